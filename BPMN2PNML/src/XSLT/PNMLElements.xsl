<?xml version="1.0" encoding="utf-8"?>
<!-- BPMN to PNML: each process becomes a net. Start and end events and exclusive (and event-based)
     gateways become places, a start event of a process holding one token; tasks, parallel gateways,
     intermediate events and call activities become transitions; a subprocess becomes a page holding
     its own content. A sequence flow becomes an arc; between two places it becomes a transition and
     two arcs, between two transitions a place and two arcs (the new node takes the flow's id and
     name). Positions are the centres of the BPMN diagram shapes, else one row in document order.
     Elements are matched by local name, so any BPMN namespace will do. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="xml" indent="yes" encoding="utf-8"/>

  <xsl:key name="byId" match="*[@id]" use="@id"/>
  <xsl:key name="shape" match="*[local-name()='BPMNShape']" use="@bpmnElement"/>

  <xsl:template match="/">
    <pnml>
      <xsl:apply-templates select="//*[local-name()='process']"/>
    </pnml>
  </xsl:template>

  <xsl:template match="*[local-name()='process']">
    <net id="{@id}" type="http://www.pnml.org/version-2009/grammar/ptnet">
      <xsl:call-template name="name"/>
      <xsl:apply-templates select="*" mode="node"/>
      <xsl:apply-templates select="*" mode="flow"/>
    </net>
  </xsl:template>

  <!-- The kind of PNML node a BPMN element becomes; none for anything else. -->
  <xsl:template match="*" mode="kind"/>
  <xsl:template mode="kind" match="*[local-name()='startEvent' or local-name()='endEvent'
      or local-name()='exclusiveGateway' or local-name()='eventBasedGateway']">place</xsl:template>
  <xsl:template mode="kind" match="*[local-name()='task' or substring(local-name(), string-length(local-name()) - 3) = 'Task'
      or local-name()='parallelGateway' or local-name()='intermediateCatchEvent' or local-name()='intermediateThrowEvent'
      or local-name()='callActivity' or local-name()='subProcess']">transition</xsl:template>

  <xsl:template match="*" mode="node">
    <xsl:variable name="kind"><xsl:apply-templates select="." mode="kind"/></xsl:variable>
    <xsl:if test="$kind != ''">
      <xsl:element name="{$kind}">
        <xsl:attribute name="id"><xsl:value-of select="@id"/></xsl:attribute>
        <xsl:call-template name="name"/>
        <xsl:call-template name="graphics"/>
        <xsl:if test="local-name()='startEvent' and local-name(..)='process'">
          <initialMarking><text>1</text></initialMarking>
        </xsl:if>
      </xsl:element>
    </xsl:if>
  </xsl:template>

  <xsl:template match="*[local-name()='subProcess']" mode="node">
    <page id="{@id}">
      <xsl:call-template name="name"/>
      <xsl:call-template name="graphics"/>
      <xsl:apply-templates select="*" mode="node"/>
      <xsl:apply-templates select="*" mode="flow"/>
    </page>
  </xsl:template>

  <xsl:template match="*" mode="flow"/>
  <xsl:template match="*[local-name()='sequenceFlow']" mode="flow">
    <xsl:variable name="source" select="key('byId', @sourceRef)"/>
    <xsl:variable name="target" select="key('byId', @targetRef)"/>
    <xsl:variable name="sourceKind"><xsl:apply-templates select="$source" mode="kind"/></xsl:variable>
    <xsl:variable name="targetKind"><xsl:apply-templates select="$target" mode="kind"/></xsl:variable>
    <xsl:choose>
      <xsl:when test="$sourceKind = '' or $targetKind = ''"/>
      <xsl:when test="$sourceKind != $targetKind">
        <arc id="{@id}" source="{@sourceRef}" target="{@targetRef}"/>
      </xsl:when>
      <xsl:otherwise>
        <xsl:variable name="sx"><xsl:apply-templates select="$source" mode="x"/></xsl:variable>
        <xsl:variable name="sy"><xsl:apply-templates select="$source" mode="y"/></xsl:variable>
        <xsl:variable name="tx"><xsl:apply-templates select="$target" mode="x"/></xsl:variable>
        <xsl:variable name="ty"><xsl:apply-templates select="$target" mode="y"/></xsl:variable>
        <xsl:variable name="between">
          <xsl:choose>
            <xsl:when test="$sourceKind = 'place'">transition</xsl:when>
            <xsl:otherwise>place</xsl:otherwise>
          </xsl:choose>
        </xsl:variable>
        <xsl:element name="{$between}">
          <xsl:attribute name="id"><xsl:value-of select="@id"/></xsl:attribute>
          <xsl:call-template name="name"/>
          <graphics><position x="{round(($sx + $tx) div 2)}" y="{round(($sy + $ty) div 2)}"/></graphics>
        </xsl:element>
        <arc id="{@id}-in" source="{@sourceRef}" target="{@id}"/>
        <arc id="{@id}-out" source="{@id}" target="{@targetRef}"/>
      </xsl:otherwise>
    </xsl:choose>
  </xsl:template>

  <xsl:template name="name">
    <xsl:if test="@name">
      <name><text><xsl:value-of select="@name"/></text></name>
    </xsl:if>
  </xsl:template>

  <xsl:template name="graphics">
    <graphics>
      <position>
        <xsl:attribute name="x"><xsl:apply-templates select="." mode="x"/></xsl:attribute>
        <xsl:attribute name="y"><xsl:apply-templates select="." mode="y"/></xsl:attribute>
      </position>
    </graphics>
  </xsl:template>

  <xsl:template match="*" mode="x">
    <xsl:variable name="bounds" select="key('shape', @id)/*[local-name()='Bounds']"/>
    <xsl:choose>
      <xsl:when test="$bounds"><xsl:value-of select="round($bounds/@x + $bounds/@width div 2)"/></xsl:when>
      <xsl:otherwise><xsl:value-of select="40 + 80 * count(preceding-sibling::*)"/></xsl:otherwise>
    </xsl:choose>
  </xsl:template>
  <xsl:template match="*" mode="y">
    <xsl:variable name="bounds" select="key('shape', @id)/*[local-name()='Bounds']"/>
    <xsl:choose>
      <xsl:when test="$bounds"><xsl:value-of select="round($bounds/@y + $bounds/@height div 2)"/></xsl:when>
      <xsl:otherwise>40</xsl:otherwise>
    </xsl:choose>
  </xsl:template>
</xsl:stylesheet>
