<?xml version="1.0" encoding="windows-1252"?>
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html"/>
  <xsl:template match="/">
    <div>
      <h3>Verification summary</h3>
      <xsl:apply-templates select="ValidationPreview/ValidationRunSummary/Table"/>
      <xsl:if test="ValidationPreview/InstrumentCartridgeDetails/HasData = 'True'">
        <h3>Instrument and cartridge</h3>
        <xsl:apply-templates select="ValidationPreview/InstrumentCartridgeDetails//Table"/>
      </xsl:if>
      <h3>Licensed modules</h3>
      <ul>
        <xsl:for-each select="ValidationPreview/ProductList/Product/ModuleList/Module">
          <li><xsl:value-of select="Id"/></li>
        </xsl:for-each>
      </ul>
    </div>
  </xsl:template>
  <xsl:template match="Table">
    <table border="1">
      <xsl:for-each select="Rows/Row">
        <tr>
          <xsl:for-each select="Cells/Cell">
            <td><xsl:value-of select="."/></td>
          </xsl:for-each>
        </tr>
      </xsl:for-each>
    </table>
  </xsl:template>
</xsl:stylesheet>
