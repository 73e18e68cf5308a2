<?xml version="1.0"?>
<!-- Device print: the print stream of a project node (FDT/Device/ParameterGroup/Parameter).
     The parameters are set from Settings\Print by clsXsl; $(...) marks are the captions of the
     language file's section Print. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform" xmlns:fdtd="urn:quanevel:fdt">
  <xsl:output method="html"/>
  <xsl:param name="parParsView">table</xsl:param>
  <xsl:param name="parGridLines">1</xsl:param>
  <xsl:param name="parDeviceDescr">1</xsl:param>
  <xsl:param name="parGraphics">1</xsl:param>
  <xsl:param name="parParGroupTitle">1</xsl:param>
  <xsl:param name="parAttrNames">1</xsl:param>
  <xsl:param name="parUnit">1</xsl:param>
  <xsl:param name="parStatus">1</xsl:param>
  <xsl:param name="parRanges">1</xsl:param>
  <xsl:param name="parDescription">1</xsl:param>
  <xsl:param name="parUnitList">1</xsl:param>

  <xsl:template match="/FDT">
    <html>
      <head><title>$(DTMNAME)<xsl:value-of select="Device/@tag"/></title></head>
      <body>
        <xsl:for-each select="Device">
          <h1>$(Device) <xsl:value-of select="@tag"/></h1>
          <xsl:if test="$parDeviceDescr = '1'">
            <h2>$(DeviceDescription)</h2>
            <table border="{$parGridLines}" cellspacing="0" cellpadding="3">
              <tr><td>$(DeviceType)</td><td><xsl:value-of select="@name"/></td></tr>
              <tr><td>$(Manufacturer)</td><td><xsl:value-of select="@manufacturer"/></td></tr>
              <tr><td>$(Version)</td><td><xsl:value-of select="@version"/></td></tr>
            </table>
          </xsl:if>
          <h2>$(DeviceParameters)</h2>
          <xsl:for-each select="ParameterGroup">
            <xsl:if test="$parParGroupTitle = '1'"><h3><xsl:value-of select="@name"/></h3></xsl:if>
            <xsl:choose>
              <xsl:when test="$parParsView = 'table'">
                <table border="{$parGridLines}" cellspacing="0" cellpadding="3">
                  <xsl:if test="$parAttrNames = '1'">
                    <tr>
                      <th>$(Name)</th><th>$(Value)</th>
                      <xsl:if test="$parUnit = '1'"><th>$(Unit)</th></xsl:if>
                      <xsl:if test="$parStatus = '1'"><th>$(State)</th></xsl:if>
                      <xsl:if test="$parRanges = '1'"><th>$(LowerValue)</th><th>$(UpperValue)</th></xsl:if>
                      <xsl:if test="$parDescription = '1'"><th>$(Description)</th></xsl:if>
                    </tr>
                  </xsl:if>
                  <xsl:for-each select="Parameter">
                    <tr>
                      <td><xsl:value-of select="@name"/></td><td><xsl:value-of select="@value"/></td>
                      <xsl:if test="$parUnit = '1'"><td><xsl:value-of select="@unit"/></td></xsl:if>
                      <xsl:if test="$parStatus = '1'"><td><xsl:value-of select="@status"/></td></xsl:if>
                      <xsl:if test="$parRanges = '1'"><td><xsl:value-of select="@lower"/></td><td><xsl:value-of select="@upper"/></td></xsl:if>
                      <xsl:if test="$parDescription = '1'"><td><xsl:value-of select="@description"/></td></xsl:if>
                    </tr>
                  </xsl:for-each>
                </table>
              </xsl:when>
              <xsl:otherwise>
                <xsl:for-each select="Parameter">
                  <p>
                    <xsl:value-of select="@name"/>: <xsl:value-of select="@value"/>
                    <xsl:if test="$parUnit = '1'"><xsl:text> </xsl:text><xsl:value-of select="@unit"/></xsl:if>
                    <xsl:if test="$parStatus = '1'"> (<xsl:value-of select="@status"/>)</xsl:if>
                    <xsl:if test="$parDescription = '1'"><br/><xsl:value-of select="@description"/></xsl:if>
                  </p>
                </xsl:for-each>
              </xsl:otherwise>
            </xsl:choose>
          </xsl:for-each>
        </xsl:for-each>
      </body>
    </html>
  </xsl:template>

  <!-- What a print stream brings besides its own style sheet is put in here by clsXsl. -->
  <xsl:template match="fdtd:FDT/fdtd:DTMStyleForCompleteDocument"/>
</xsl:stylesheet>
