<?xml version="1.0" encoding="utf-8"?>
<!-- A sample assembly (README "Stand-in document format"): two parts, a subassembly and a suppressed occurrence;
     samples/Gearbox.dft shows it. -->
<SolidEdgeDocument Type="Assembly">
  <OccurrenceProperty Name="Position" PropertyBehavior="Global" Description="Mounting position" />
  <Occurrence File="Shaft.par" Quantity="2"><OccurrenceProperty Name="Position" Value="A1" /></Occurrence>
  <Occurrence File="Bracket.par" />
  <Occurrence File="Cover.asm" />
  <Occurrence File="Shaft.par" Suppressed="true" />
  <PropertySet Name="ProjectInformation"><Property Name="Document Number" Value="GB-100" /><Property Name="Revision" Value="B" /></PropertySet>
</SolidEdgeDocument>
