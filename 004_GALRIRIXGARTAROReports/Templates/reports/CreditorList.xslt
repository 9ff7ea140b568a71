<?xml version="1.0" encoding="utf-8"?>
<!-- Кредиторы (ReportBO.PrintCreditorList) in its plainest form: a row a record. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8"/>
  <xsl:template match="/parameters">
    <html>
      <head><meta http-equiv="Content-Type" content="text/html; charset=utf-8"/><title>Кредиторы</title></head>
      <body>
        <h3>Кредиторы</h3>
        <table border="1" cellspacing="0" cellpadding="3">
          <tr><th>№</th><th>Кредитор</th><th>Телефон</th><th>Населённый пункт</th></tr>
          <xsl:for-each select="creditor">
            <tr><td><xsl:value-of select="RecordNumber"/></td><td><xsl:value-of select="CreditorFullName"/></td><td><xsl:value-of select="phone"/></td><td><xsl:value-of select="SettlementFullName"/></td></tr>
          </xsl:for-each>
        </table>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
