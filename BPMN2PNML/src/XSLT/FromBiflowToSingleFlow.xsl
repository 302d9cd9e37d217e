<?xml version="1.0" encoding="utf-8"?>
<!-- BPMN to BPMN: copies the document, and writes every two-way flow (associationDirection="Both")
     as two one-way flows, the second one back from target to source with the id "<id>-back". -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="xml" encoding="utf-8"/>

  <xsl:template match="@*|node()">
    <xsl:copy>
      <xsl:apply-templates select="@*|node()"/>
    </xsl:copy>
  </xsl:template>

  <xsl:template match="*[@associationDirection='Both']">
    <xsl:copy>
      <xsl:apply-templates select="@*"/>
      <xsl:attribute name="associationDirection">One</xsl:attribute>
      <xsl:apply-templates select="node()"/>
    </xsl:copy>
    <xsl:copy>
      <xsl:apply-templates select="@*"/>
      <xsl:attribute name="id"><xsl:value-of select="concat(@id, '-back')"/></xsl:attribute>
      <xsl:attribute name="sourceRef"><xsl:value-of select="@targetRef"/></xsl:attribute>
      <xsl:attribute name="targetRef"><xsl:value-of select="@sourceRef"/></xsl:attribute>
      <xsl:attribute name="associationDirection">One</xsl:attribute>
      <xsl:apply-templates select="node()"/>
    </xsl:copy>
  </xsl:template>
</xsl:stylesheet>
