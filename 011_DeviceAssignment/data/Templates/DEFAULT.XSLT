<?xml version="1.0" encoding="utf-8"?>
<!-- The calibration editor's print window, XML option: the XML written (a calibration's single
     values, curves and maps) as one HTML page beside it. A curve's or map's first row holds its
     breakpoints, each row after it the row's breakpoint and its values. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8" indent="yes"/>
  <xsl:key name="top" match="CalibrationArrayTopRow" use="ArrayIndex"/>
  <xsl:key name="rows" match="CalibrationArrayDataRow" use="ArrayIndex"/>

  <xsl:template match="/XDF">
    <html>
      <head><title>Calibration</title></head>
      <body>
        <h1>Calibration</h1>
        <table border="1">
          <tr><th>Factory name</th><th>Name</th><th>ASAP name</th><th>Unit</th><th>Value</th></tr>
          <xsl:for-each select="CalibrationValues">
            <tr>
              <td><xsl:value-of select="FactoryName"/></td>
              <td><xsl:value-of select="VarName"/></td>
              <td><xsl:value-of select="ASAPName"/></td>
              <td><xsl:value-of select="Var_Unit"/></td>
              <td><xsl:value-of select="Var_Value"/></td>
            </tr>
          </xsl:for-each>
        </table>
        <xsl:apply-templates select="CalibrationCurves|CalibrationMaps"/>
      </body>
    </html>
  </xsl:template>

  <xsl:template match="CalibrationCurves|CalibrationMaps">
    <h2><xsl:value-of select="concat(FactoryName, ' - ', VarName, ' - ', ASAPName, ' (', Var_Unit, ')')"/></h2>
    <table border="1">
      <tr>
        <th></th>
        <xsl:call-template name="cells"><xsl:with-param name="values" select="key('top', ArrayIndex)/Values"/></xsl:call-template>
      </tr>
      <xsl:for-each select="key('rows', ArrayIndex)">
        <tr>
          <th><xsl:value-of select="RowHeader"/></th>
          <xsl:call-template name="cells"><xsl:with-param name="values" select="Values"/></xsl:call-template>
        </tr>
      </xsl:for-each>
    </table>
  </xsl:template>

  <!-- One cell a value of a row's values, separated by ";". -->
  <xsl:template name="cells">
    <xsl:param name="values"/>
    <td><xsl:value-of select="substring-before(concat($values, ';'), ';')"/></td>
    <xsl:if test="contains($values, ';')">
      <xsl:call-template name="cells"><xsl:with-param name="values" select="substring-after($values, ';')"/></xsl:call-template>
    </xsl:if>
  </xsl:template>
</xsl:stylesheet>
