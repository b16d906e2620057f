<?xml version="1.0" encoding="utf-8"?>
<!-- Watch template export: one worksheet, a row per device (name, address, then the value of each template point). -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform"
    xmlns="urn:schemas-microsoft-com:office:spreadsheet"
    xmlns:ss="urn:schemas-microsoft-com:office:spreadsheet">
  <xsl:output method="xml" indent="yes"/>
  <xsl:template match="/Data">
    <xsl:processing-instruction name="mso-application">progid="Excel.Sheet"</xsl:processing-instruction>
    <Workbook>
      <Worksheet ss:Name="Watch">
        <Table>
          <Row>
            <Cell><Data ss:Type="String">Device</Data></Cell>
            <Cell><Data ss:Type="String">Address</Data></Cell>
            <xsl:for-each select="Device[1]/Point">
              <Cell><Data ss:Type="String"><xsl:value-of select="Name"/></Data></Cell>
            </xsl:for-each>
          </Row>
          <xsl:for-each select="Device">
            <Row>
              <Cell><Data ss:Type="String"><xsl:value-of select="Name"/></Data></Cell>
              <Cell><Data ss:Type="String"><xsl:value-of select="Address"/></Data></Cell>
              <xsl:for-each select="Point">
                <Cell><Data ss:Type="String"><xsl:value-of select="Value"/></Data></Cell>
              </xsl:for-each>
            </Row>
          </xsl:for-each>
        </Table>
      </Worksheet>
    </Workbook>
  </xsl:template>
</xsl:stylesheet>
