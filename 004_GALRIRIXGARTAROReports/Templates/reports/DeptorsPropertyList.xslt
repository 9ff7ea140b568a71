<?xml version="1.0" encoding="utf-8"?>
<!-- Имущество должника (ReportBO.PrintDeptorsPropertyList) in its plainest form: a row a record. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8"/>
  <xsl:template match="/parameters">
    <html>
      <head><meta http-equiv="Content-Type" content="text/html; charset=utf-8"/><title>Имущество должника</title></head>
      <body>
        <h3>Имущество должника</h3>
        <table border="1" cellspacing="0" cellpadding="3">
          <tr><th>№</th><th>Имущество</th><th>Владелец</th><th>Оценка</th><th>Примечание</th></tr>
          <xsl:for-each select="debt">
            <tr><td><xsl:value-of select="PropNumber"/></td><td><xsl:value-of select="PropName"/></td><td><xsl:value-of select="PropOwner"/></td><td><xsl:value-of select="PropPriceEstimation"/></td><td><xsl:value-of select="PropNote"/></td></tr>
          </xsl:for-each>
        </table>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
