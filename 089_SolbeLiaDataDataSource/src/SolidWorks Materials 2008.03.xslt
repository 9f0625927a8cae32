<?xml version="1.0" encoding="utf-8"?>
<!--
  Reads a SolidWorks material database (.sldmat, the "materials" document of format 2008.03: classification
  elements holding material elements) into one element that serves both material sources:
  - MaterialDataSource fills a table from its data:Columns and data:Rows (one row per material);
  - MaterialDataBaseDataSource shows it as a tree: Category (database) / Category (classification) / Item (material),
    each Item holding a Data element.
  Parameters: DatabaseName and DatabaseFileName (MaterialDataBaseDataSource), SourceFileName and
  SourceFileNameWithoutExtension (MaterialDataSource, through XmlFile).
-->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform"
                xmlns:data="http://www.solbelia.com/Schemas/Data.1.1.0.xsd">
  <xsl:param name="DatabaseName"/>
  <xsl:param name="DatabaseFileName"/>
  <xsl:param name="SourceFileName"/>
  <xsl:param name="SourceFileNameWithoutExtension"/>

  <xsl:variable name="database">
    <xsl:choose>
      <xsl:when test="string($DatabaseName)"><xsl:value-of select="$DatabaseName"/></xsl:when>
      <xsl:otherwise><xsl:value-of select="$SourceFileNameWithoutExtension"/></xsl:otherwise>
    </xsl:choose>
  </xsl:variable>

  <xsl:template match="/">
    <Category Name="{$database}" Description="{concat($DatabaseFileName, $SourceFileName)}">
      <data:Columns>
        <data:Column Id="Database" Name="Database" DataType="String"/>
        <data:Column Id="Classification" Name="Classification" DataType="String"/>
        <data:Column Id="Material" Name="Material" DataType="String"/>
        <data:Column Id="Description" Name="Description" DataType="String"/>
      </data:Columns>
      <data:Rows>
        <xsl:for-each select="/*[local-name()='materials']/*[local-name()='classification']/*[local-name()='material']">
          <data:Row>
            <data:Data><xsl:value-of select="$database"/></data:Data>
            <data:Data><xsl:value-of select="../@name"/></data:Data>
            <data:Data><xsl:value-of select="@name"/></data:Data>
            <data:Data><xsl:value-of select="@description"/></data:Data>
          </data:Row>
        </xsl:for-each>
      </data:Rows>
      <xsl:for-each select="/*[local-name()='materials']/*[local-name()='classification']">
        <Category Name="{@name}" Description="{@name}">
          <xsl:for-each select="*[local-name()='material']">
            <Item Name="{@name}" Description="{@description}">
              <Data Database="{$database}" Classification="{../@name}" Material="{@name}"/>
            </Item>
          </xsl:for-each>
        </Category>
      </xsl:for-each>
    </Category>
  </xsl:template>
</xsl:stylesheet>
