<?xml version="1.0" encoding="utf-8"?>
<!-- The classic properties mode's user interface: turns the profile into XAML that UIElementFactory loads. The main
     selection box picks the documents; each variable definition of the profile gets a labelled text box bound by
     name to the selected item proxy. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="xml" indent="yes" />
  <xsl:template match="/">
    <StackPanel xmlns="http://schemas.microsoft.com/winfx/2006/xaml/presentation"
                xmlns:x="http://schemas.microsoft.com/winfx/2006/xaml"
                xmlns:c="clr-namespace:SolbeLia.Wpf.Controls;assembly=SolbeLia.Wpf.Controls">
      <c:SelectionBox x:Name="MainSelectionBox" Header="Selection" IsActivated="True" />
      <xsl:for-each select="//*[local-name()='VariableDefinition']">
        <TextBlock Text="{@Name}" />
        <TextBox Text="{{Binding Path=[{@Name}]}}" />
      </xsl:for-each>
    </StackPanel>
  </xsl:template>
</xsl:stylesheet>
