<?xml version="1.0"?>
<!-- Project print: one table row per project node (XML/PWDocNodes.xml, XML/PWDocNode.xml).
     The parameters are set from Settings\Print by clsXsl; $(...) marks are the captions of the
     language file's section Print. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html"/>
  <xsl:param name="parParsView">table</xsl:param>
  <xsl:param name="parGridLines">1</xsl:param>
  <xsl:param name="parGraphics">1</xsl:param>
  <xsl:param name="parAttrNames">1</xsl:param>
  <xsl:param name="parDepthIndent">20</xsl:param>
  <xsl:param name="parDeviceTag">1</xsl:param>
  <xsl:param name="parAddress">1</xsl:param>
  <xsl:param name="parChannel">1</xsl:param>
  <xsl:param name="parDeviceType">1</xsl:param>
  <xsl:param name="parDevice">0</xsl:param>
  <xsl:param name="parManufacturer">1</xsl:param>
  <xsl:param name="parGenerated">0</xsl:param>
  <xsl:param name="parLastChanged">0</xsl:param>
  <xsl:param name="parComment">0</xsl:param>

  <xsl:template match="/DocNodes">
    <html>
      <head><title><xsl:value-of select="Title"/></title></head>
      <body>
        <h1><xsl:value-of select="Title"/></h1>
        <table border="{$parGridLines}" cellspacing="0" cellpadding="3">
          <xsl:if test="$parAttrNames = '1'">
            <tr>
              <th><xsl:if test="$parDeviceTag = '1'">$(DeviceTag)</xsl:if></th>
              <xsl:if test="$parDevice = '1'"><th>$(Device)</th></xsl:if>
              <xsl:if test="$parAddress = '1'"><th>$(Address)</th></xsl:if>
              <xsl:if test="$parChannel = '1'"><th>$(Channel)</th></xsl:if>
              <xsl:if test="$parDeviceType = '1'"><th>$(DeviceType)</th></xsl:if>
              <xsl:if test="$parManufacturer = '1'"><th>$(Manufacturer)</th></xsl:if>
              <xsl:if test="$parGenerated = '1'"><th>$(Generated)</th></xsl:if>
              <xsl:if test="$parLastChanged = '1'"><th>$(LastChanged)</th></xsl:if>
              <xsl:if test="$parComment = '1'"><th>$(Comment)</th></xsl:if>
            </tr>
          </xsl:if>
          <xsl:for-each select="DocNode">
            <tr>
              <td style="padding-left:{@depth * $parDepthIndent}px">
                <xsl:if test="$parGraphics = '1' and Icon != ''"><img src="{Icon}"/></xsl:if>
                <xsl:if test="$parDeviceTag = '1'"><xsl:value-of select="Tag"/></xsl:if>
              </td>
              <xsl:if test="$parDevice = '1'"><td><xsl:value-of select="Name"/></td></xsl:if>
              <xsl:if test="$parAddress = '1'"><td><xsl:value-of select="Address"/></td></xsl:if>
              <xsl:if test="$parChannel = '1'"><td><xsl:value-of select="Channel"/></td></xsl:if>
              <xsl:if test="$parDeviceType = '1'"><td><xsl:value-of select="DeviceType"/></td></xsl:if>
              <xsl:if test="$parManufacturer = '1'"><td><xsl:value-of select="Manufacturer"/></td></xsl:if>
              <xsl:if test="$parGenerated = '1'"><td><xsl:value-of select="Generated"/></td></xsl:if>
              <xsl:if test="$parLastChanged = '1'"><td><xsl:value-of select="LastChanged"/></td></xsl:if>
              <xsl:if test="$parComment = '1'"><td><xsl:value-of select="Comment"/></td></xsl:if>
            </tr>
          </xsl:for-each>
        </table>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
