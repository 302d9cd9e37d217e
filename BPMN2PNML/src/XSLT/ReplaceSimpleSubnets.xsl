<?xml version="1.0" encoding="utf-8"?>
<!-- PNML to PNML: copies the net, and replaces each simple subnet, a page that holds no place, arc
     or page and at most one transition (a collapsed subprocess), by a transition with the page's id,
     name and graphics, so the arcs to and from the page connect to it. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="xml" indent="yes" encoding="utf-8"/>

  <xsl:template match="@*|node()">
    <xsl:copy>
      <xsl:apply-templates select="@*|node()"/>
    </xsl:copy>
  </xsl:template>

  <xsl:template match="page[not(place|arc|page|referencePlace) and count(transition) &lt;= 1]">
    <transition id="{@id}">
      <xsl:apply-templates select="name|graphics"/>
      <xsl:if test="not(name)">
        <xsl:apply-templates select="transition/name"/>
      </xsl:if>
    </transition>
  </xsl:template>
</xsl:stylesheet>
