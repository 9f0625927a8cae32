<?xml version="1.0" encoding="utf-8"?>
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform"
                xmlns:old="http://www.solbelia.com/Schemas/Sample.1.0.0.xsd"
                xmlns="http://www.solbelia.com/Schemas/Sample.1.1.0.xsd">
  <xsl:template match="old:Sample">
    <Sample>
      <xsl:for-each select="old:Item">
        <Item Name="{@Text}" />
      </xsl:for-each>
    </Sample>
  </xsl:template>
</xsl:stylesheet>
