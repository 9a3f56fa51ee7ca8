' Reads mass, volume and surface area of Solid Edge part, sheet-metal and assembly documents. For
' parts and sheet metal, GetPartMass asks PartPhysicalStatus which source applies. It then takes
' model-based values from the first model via GetModels and GetModelPhysicalProp, or stored user
' values via GetUserPhysicalProp. Assemblies go from GetAsmMass to GetAssemblyPhysicalProps, which
' also writes a log line. Each reader zeroes its ByRef outputs before querying, so a query that
' returns early leaves zeros.
Imports SolidEdgeAssembly_VALRETIA
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgePart_VALRETIA

''' <summary>
''' This class holds only shared members and no state, so every call queries the document again.
''' </summary>
Public Class PhysicalProperties


    ''' <summary>
    ''' Gibt zurück, ob die Part-Physical-Properties OK sind
    ''' </summary>
    ''' <param name="seDoc">Solid Edge Document</param>
    Public Shared Function PartPhysicalStatus(ByVal seDoc As SolidEdgeDocument) As PhysicalPropertiesStatusConstants
        ' Nothing converted to the enum return type becomes the enum's zero value.
        If seDoc Is Nothing Then Return Nothing

        ' Ordinary and synchronous part and sheet-metal types, as GetModels and GetUserPhysicalProp accept.
        If seDoc.Type = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igPartDocument Or seDoc.Type = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igSyncPartDocument Then
            Return DirectCast(seDoc, PartDocument).PhysicalPropertiesStatus
        ElseIf seDoc.Type = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igSheetMetalDocument Or seDoc.Type = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igSyncSheetMetalDocument Then
            Return DirectCast(seDoc, SheetMetalDocument).PhysicalPropertiesStatus
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Geben die Assembly Physical properties zurück
    ''' </summary>
    ''' <param name="seDoc">Solid Edge Dokument (Baugruppe)</param>
    Public Shared Function AsmPhysicalStatus(ByVal seDoc As SolidEdgeDocument) As Boolean
        If seDoc Is Nothing Then Return False

        If seDoc.Type = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igAssemblyDocument Then
            ' IsUpToDate is read live from the assembly's physical-property object, and every
            ' other document type reports False.
            Return DirectCast(seDoc, AssemblyDocument).PhysicalProperties.IsUpToDate
        Else
            Return False
        End If
    End Function


    Public Shared Function GetPartMass(ByVal seDoc As SolidEdgeDocument) As Double
        Dim mass, vol As Double
        Dim surface As Double

        ' PartPhysicalStatus is evaluated again in the ElseIf. Any status other than these two
        ' falls past both branches, and the function then returns the Double default 0.
        If PartPhysicalStatus(seDoc) = PhysicalPropertiesStatusConstants.igPhysicalPropertiesModelBased Then
            GetModelPhysicalProp(seDoc, mass, vol, surface)
            Return mass
        ElseIf PartPhysicalStatus(seDoc) = PhysicalPropertiesStatusConstants.igPhysicalPropertiesUserDefined Then
            GetUserPhysicalProp(seDoc, mass, vol, surface)
            Return mass
        End If
    End Function

    Public Shared Function GetAsmMass(ByVal seDoc As SolidEdgeDocument) As Double
        Dim oAsm As AssemblyDocument = TryCast(seDoc, AssemblyDocument)
        Dim oAsmPhysical As AssemblyPhysicalProperties = oAsm.PhysicalProperties
        Dim mass, Vol As Double
        Dim surface As Double

        ' The mass is returned only when GetAssemblyPhysicalProps reports True, and otherwise the
        ' result is 0 even though a mass was read.
        If GetAssemblyPhysicalProps(oAsm, mass, Vol, surface) Then
            Return mass
        Else
            Return 0
        End If

    End Function


    ''' <summary>
    ''' Berechnet Volumen und Fläche aus Solid Edge Model
    ''' </summary>
    Private Shared Sub GetModelPhysicalProp(ByVal oDocument As SolidEdgeDocument, ByRef dMass As Double, ByRef dVolume As Double, ByRef dSurface As Double)

        ' This receives the status reported by the model, and the check at the end uses it to
        ' decide whether the outputs are kept.
        Dim lStatus As Integer
        Dim i, j As Double
        ' VB array sizes are upper indices, so (2) allocates three elements, (5) six and (8) nine;
        ' they serve as output buffers for the COM call.
        Dim dCoGX(2) As Double
        Dim dCoGY(2) As Double
        Dim dMom(5) As Double
        Dim dAxis(2) As Double
        Dim dPrinMo(8) As Double
        Dim dRadii(2) As Double

        'erfolgt unabhängig vom Physical Status (was Defaultwerte ergibt für nicht relevant)

        dMass = 0.0
        dVolume = 0.0
        dSurface = 0.0

        Try
            Dim seModels As Models = GetModels(oDocument)
            ' An unsupported document type returns here with the zeros set above and skips the
            ' status check.
            If seModels Is Nothing Then Return
            ' Only the first model is measured, since COM collections are 1-based. The output
            ' order is volume, surface, mass, which differs from this method's parameters. An
            ' exception is swallowed, and the status check below then decides what is kept.
            seModels.Item(1).GetPhysicalProperties(lStatus, i, j,
                                    dVolume, dSurface, dMass,
                                    dCoGX, dCoGY,
                                    dMom, dAxis, dPrinMo,
                                    dRadii, 0.01745)

        Catch ex As Exception
        End Try

        '// If the properties status doesn't equal one (igPhysicalPropertiesModelBased)
        '// then set the mass, volume and area to zero
        If lStatus <> PhysicalPropertiesStatusConstants.igPhysicalPropertiesModelBased Then
            dMass = 0.0
            dVolume = 0.0
            dSurface = 0.0
        End If
    End Sub

    ''' <summary>
    ''' Maps the same four document types as PartPhysicalStatus to their Models collection, and
    ''' yields Nothing for any other type or for Nothing.
    ''' </summary>
    Private Shared Function GetModels(ByVal oDocument As SolidEdgeDocument) As Models
        If oDocument Is Nothing Then Return Nothing
        If oDocument.Type = DocumentTypeConstants.igPartDocument Or oDocument.Type = DocumentTypeConstants.igSyncPartDocument Then
            Dim oPart As PartDocument = DirectCast(oDocument, PartDocument)
            Return oPart.Models
        ElseIf oDocument.Type = DocumentTypeConstants.igSheetMetalDocument Or oDocument.Type = DocumentTypeConstants.igSyncSheetMetalDocument Then
            Dim oSheet As SheetMetalDocument = DirectCast(oDocument, SheetMetalDocument)
            Return oSheet.Models
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Liest User Physical Properties aus
    ''' </summary>
    Private Shared Sub GetUserPhysicalProp(ByVal oDocument As SolidEdgeDocument, ByRef dMass As Double, ByRef dVolume As Double, ByRef dSurface As Double)

        Dim dCoGX(2) As Double
        Dim dCoGY(2) As Double
        Dim dMom(5) As Double
        Dim dAxis(2) As Double
        Dim dPrinMo(8) As Double
        Dim dRadii(2) As Double

        ' Zeroing first means a Nothing or unsupported document leaves all three outputs at 0.
        dMass = 0.0
        dVolume = 0.0
        dSurface = 0.0
        If oDocument Is Nothing Then
            Return
        End If

        If oDocument.Type = DocumentTypeConstants.igPartDocument Or oDocument.Type = DocumentTypeConstants.igSyncPartDocument Then
            Dim oPart As PartDocument = DirectCast(oDocument, PartDocument)

            ' User-defined values are read as stored on the document, in volume, surface, mass
            ' order, and no status check follows.
            oPart.GetUserPhysicalProperties(dVolume, dSurface, dMass, dCoGX, dCoGY,
                                                dMom, dAxis, dPrinMo, dRadii)

        ElseIf oDocument.Type = DocumentTypeConstants.igSheetMetalDocument Or oDocument.Type = DocumentTypeConstants.igSyncSheetMetalDocument Then
            Dim oSheet As SheetMetalDocument = DirectCast(oDocument, SheetMetalDocument)

            oSheet.GetUserPhysicalProperties(dVolume, dSurface, dMass, dCoGX, dCoGY,
                                             dMom, dAxis, dPrinMo, dRadii)

        Else
            Return
        End If
    End Sub

    Public Shared Function GetAssemblyPhysicalProps(ByVal oAsm As AssemblyDocument, ByRef dMass As Double, ByRef dVolume As Double, ByRef dSurface As Double) As Boolean
        Dim bStatus As Boolean
        Dim bPhysUpToDate As Boolean
        Dim bUserDefined As Boolean

        ' IndentLog and UnindentLog bracket this method's log output under the module name PHYS.
        ToolBase.g_logging.IndentLog()
        ToolBase.g_logging.LoggingModule = "PHYS"

        Dim oAsmPhysical As AssemblyPhysicalProperties = oAsm.PhysicalProperties

        Dim dCoGX(2) As Double
        Dim dCoGY(2) As Double
        Dim dMom(5) As Double
        ' The assembly call takes three separate axis arrays, so dPrinMo has three elements here
        ' rather than nine.
        Dim dPrinMo(2) As Double
        Dim dAxis1(2) As Double
        Dim dAxis2(2) As Double
        Dim dAxis3(2) As Double
        Dim dRadii(2) As Double

        dMass = 0.0
        dVolume = 0.0
        dSurface = 0.0
        bStatus = False
        'Get the mass properties
        oAsmPhysical.GetAssemblyPhysicalProperties(dMass, dVolume, dSurface, dCoGX, dCoGY, dMom, dAxis1, dAxis2, dAxis3, dPrinMo, dRadii, bUserDefined, bPhysUpToDate)

        ' Not binds tighter than Or. With bUserDefined False the result is True whatever
        ' bPhysUpToDate is, and with bUserDefined True it follows bPhysUpToDate.
        If Not bUserDefined Or bPhysUpToDate Then
            bStatus = True
        End If
        ' IIf returns Object, hence the ToString, and this line is logged at level 2 whatever
        ' bStatus is.
        ToolBase.g_logging.WriteLog(2, "Get Physical Props, Asm physical: " & IIf(bPhysUpToDate, "OK", "nicht aktuell").ToString)

        ToolBase.g_logging.UnindentLog()
        Return bStatus
    End Function

End Class
