<?xml version="1.0" encoding="utf-8"?>
<!-- Profile 5.10.0 to 6.0.0: the same elements in the 6.0.0 namespace; the profile sections move
     the older layout into features when the profile is read. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform"
                xmlns:old="http://www.solbelia.com/Schemas/ObveVik/Profile.5.10.0.xsd">
  <xsl:template match="old:*">
    <xsl:element name="cw:{local-name()}" namespace="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
      <xsl:apply-templates select="@*|node()" />
    </xsl:element>
  </xsl:template>
  <xsl:template match="@*|node()">
    <xsl:copy>
      <xsl:apply-templates select="@*|node()" />
    </xsl:copy>
  </xsl:template>
</xsl:stylesheet>
