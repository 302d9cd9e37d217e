<?xml version="1.0" encoding="utf-8"?>
<!--
  PNML (as PNMLIO writes it) to a CPN Tools 6 net (.cpn): one page with every place, transition
  and flow arc of the net and its pages. Places get colour set UNIT and their marking as n`();
  parallel flow arcs between one place and one transition become one arc with weight n`().
  Arcs of another type (inhibitor, reset, store arcs) and arcs to reference nodes are left out.
-->
<xsl:stylesheet version="1.0"
    xmlns:xsl="http://www.w3.org/1999/XSL/Transform"
    xmlns:pn="http://www.pnml.org/version-2009/grammar/pnml"
    exclude-result-prefixes="pn">

  <xsl:output method="xml" indent="yes" encoding="iso-8859-1"
      doctype-public="-//CPN//DTD CPNXML 1.0//EN"
      doctype-system="http://cpntools.org/DTD/6/cpn.dtd"/>

  <xsl:key name="node" match="pn:place|pn:transition" use="@id"/>
  <xsl:key name="flow" match="pn:arc[not(pn:type)]" use="concat(@source, ' ', @target)"/>

  <xsl:template match="/">
    <workspaceElements>
      <generator tool="CPN Tools" version="4.0.1" format="6"/>
      <cpnet>
        <globbox>
          <block id="IDdecl">
            <id>Standard declarations</id>
            <color id="IDunit">
              <id>UNIT</id>
              <unit/>
            </color>
          </block>
        </globbox>
        <xsl:for-each select="(//pn:net)[1]">
          <page id="IDpage">
            <pageattr name="{@id}"/>
            <xsl:apply-templates select=".//pn:place | .//pn:transition"/>
            <xsl:apply-templates select=".//pn:arc[not(pn:type)][generate-id() = generate-id(key('flow', concat(@source, ' ', @target))[1])]"/>
            <constraints/>
          </page>
        </xsl:for-each>
        <instances>
          <instance id="IDinstance" page="IDpage"/>
        </instances>
        <binders/>
        <monitorblock name="Monitors"/>
      </cpnet>
    </workspaceElements>
  </xsl:template>

  <!-- CPN Tools has its y axis pointing up. -->
  <xsl:template name="posattr">
    <xsl:param name="dx" select="0"/>
    <xsl:param name="dy" select="0"/>
    <posattr x="{sum(pn:graphics/pn:position/@x) + $dx}" y="{$dy - sum(pn:graphics/pn:position/@y)}"/>
  </xsl:template>

  <xsl:template name="attrs">
    <fillattr colour="White" pattern="" filled="false"/>
    <lineattr colour="Black" thick="1" type="Solid"/>
    <textattr colour="Black" bold="false"/>
  </xsl:template>

  <xsl:template name="label">
    <xsl:param name="id"/>
    <xsl:param name="text"/>
    <xsl:param name="dy"/>
    <xsl:element name="{$id}">
      <xsl:attribute name="id"><xsl:value-of select="concat('ID', generate-id(), $id)"/></xsl:attribute>
      <xsl:call-template name="posattr">
        <xsl:with-param name="dy" select="$dy"/>
      </xsl:call-template>
      <xsl:call-template name="attrs"/>
      <text tool="CPN Tools" version="4.0.1"><xsl:value-of select="$text"/></text>
    </xsl:element>
  </xsl:template>

  <xsl:template name="name">
    <xsl:choose>
      <xsl:when test="string(pn:name/pn:text)"><xsl:value-of select="pn:name/pn:text"/></xsl:when>
      <xsl:otherwise><xsl:value-of select="@id"/></xsl:otherwise>
    </xsl:choose>
  </xsl:template>

  <xsl:template match="pn:place">
    <place id="ID{generate-id()}">
      <xsl:call-template name="posattr"/>
      <xsl:call-template name="attrs"/>
      <text><xsl:call-template name="name"/></text>
      <ellipse w="{pn:graphics/pn:dimension/@x}" h="{pn:graphics/pn:dimension/@y}"/>
      <token x="-10.000000" y="0.000000"/>
      <marking x="0.000000" y="0.000000" hidden="false"/>
      <xsl:call-template name="label">
        <xsl:with-param name="id" select="'type'"/>
        <xsl:with-param name="text" select="'UNIT'"/>
        <xsl:with-param name="dy" select="-30"/>
      </xsl:call-template>
      <xsl:call-template name="label">
        <xsl:with-param name="id" select="'initmark'"/>
        <xsl:with-param name="text">
          <xsl:if test="number(pn:initialMarking/pn:text) &gt; 0">
            <xsl:value-of select="concat(number(pn:initialMarking/pn:text), '`()')"/>
          </xsl:if>
        </xsl:with-param>
        <xsl:with-param name="dy" select="30"/>
      </xsl:call-template>
    </place>
  </xsl:template>

  <xsl:template match="pn:transition">
    <trans id="ID{generate-id()}" explicit="false">
      <xsl:call-template name="posattr"/>
      <xsl:call-template name="attrs"/>
      <text><xsl:call-template name="name"/></text>
      <box w="{pn:graphics/pn:dimension/@x}" h="{pn:graphics/pn:dimension/@y}"/>
      <binding x="7.200000" y="-3.000000"/>
      <xsl:call-template name="label">
        <xsl:with-param name="id" select="'cond'"/>
        <xsl:with-param name="dy" select="30"/>
      </xsl:call-template>
      <xsl:call-template name="label">
        <xsl:with-param name="id" select="'time'"/>
        <xsl:with-param name="dy" select="30"/>
      </xsl:call-template>
      <xsl:call-template name="label">
        <xsl:with-param name="id" select="'code'"/>
        <xsl:with-param name="dy" select="-30"/>
      </xsl:call-template>
      <xsl:call-template name="label">
        <xsl:with-param name="id" select="'priority'"/>
        <xsl:with-param name="dy" select="-30"/>
      </xsl:call-template>
    </trans>
  </xsl:template>

  <!-- The first of a run of parallel flow arcs; the others only add to its weight. -->
  <xsl:template match="pn:arc">
    <xsl:variable name="source" select="key('node', @source)"/>
    <xsl:variable name="target" select="key('node', @target)"/>
    <xsl:if test="($source/self::pn:place and $target/self::pn:transition) or ($source/self::pn:transition and $target/self::pn:place)">
      <arc id="ID{generate-id()}" order="1">
        <xsl:attribute name="orientation">
          <xsl:choose>
            <xsl:when test="$source/self::pn:place">PtoT</xsl:when>
            <xsl:otherwise>TtoP</xsl:otherwise>
          </xsl:choose>
        </xsl:attribute>
        <posattr x="0.000000" y="0.000000"/>
        <xsl:call-template name="attrs"/>
        <arrowattr headsize="1.200000" currentcyckle="2"/>
        <transend idref="ID{generate-id(($source|$target)/self::pn:transition)}"/>
        <placeend idref="ID{generate-id(($source|$target)/self::pn:place)}"/>
        <annot id="ID{generate-id()}annot">
          <posattr x="{(sum($source/pn:graphics/pn:position/@x) + sum($target/pn:graphics/pn:position/@x)) div 2}"
                   y="{10 - (sum($source/pn:graphics/pn:position/@y) + sum($target/pn:graphics/pn:position/@y)) div 2}"/>
          <xsl:call-template name="attrs"/>
          <text tool="CPN Tools" version="4.0.1"><xsl:value-of select="concat(count(key('flow', concat(@source, ' ', @target))), '`()')"/></text>
        </annot>
      </arc>
    </xsl:if>
  </xsl:template>
</xsl:stylesheet>
