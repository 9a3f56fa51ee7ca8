<?xml version="1.0" encoding="utf-8"?>
<!-- A sample subassembly (README "Stand-in document format"): a sheet-metal part and an internal component. Used by samples/Gearbox.asm. -->
<SolidEdgeDocument Type="Assembly">
  <Occurrence File="Lid.psm" />
  <Occurrence Internal="Seal" Quantity="4" />
  <PropertySet Name="ProjectInformation"><Property Name="Document Number" Value="CV-400" /><Property Name="Revision" Value="A" /></PropertySet>
</SolidEdgeDocument>
