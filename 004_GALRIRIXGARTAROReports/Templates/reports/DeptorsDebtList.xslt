<?xml version="1.0" encoding="utf-8"?>
<!-- Дебиторская задолженность (ReportBO.PrintDeptorsDebtList) in its plainest form: a row a record. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8"/>
  <xsl:template match="/parameters">
    <html>
      <head><meta http-equiv="Content-Type" content="text/html; charset=utf-8"/><title>Дебиторская задолженность</title></head>
      <body>
        <h3>Дебиторская задолженность</h3>
        <table border="1" cellspacing="0" cellpadding="3">
          <tr><th>№</th><th>Дебитор</th><th>Адрес</th><th>Сумма</th><th>Дата</th><th>Состояние</th></tr>
          <xsl:for-each select="debt">
            <tr><td><xsl:value-of select="DebtNumber"/></td><td><xsl:value-of select="DebitorName"/></td><td><xsl:value-of select="DebitorAddress"/></td><td><xsl:value-of select="Summ"/></td><td><xsl:value-of select="DebtDate"/></td><td><xsl:value-of select="State"/></td></tr>
          </xsl:for-each>
        </table>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
