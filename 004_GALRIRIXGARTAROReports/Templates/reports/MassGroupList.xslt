<?xml version="1.0" encoding="utf-8"?>
<!-- Конкурсная масса по группам (ReportBO.PrintMassGroupsList) in its plainest form: a row a group, then the totals. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8"/>
  <xsl:template match="/parameters">
    <html>
      <head><meta http-equiv="Content-Type" content="text/html; charset=utf-8"/><title>Конкурсная масса по группам</title></head>
      <body>
        <h3>Конкурсная масса по группам</h3>
        <p>Должник: <xsl:value-of select="DebtorName"/></p>
        <table border="1" cellspacing="0" cellpadding="3">
          <tr><th>Группа</th><th>Количество</th><th>Балансовая</th><th>Остаточная</th><th>Оценочная</th><th>Цена продажи</th></tr>
          <xsl:for-each select="MassaGroup|ItogoGroup">
            <tr><td><xsl:value-of select="GroupName"/></td><td><xsl:value-of select="NumberOfItems"/></td><td><xsl:value-of select="BalansStoimost"/></td><td><xsl:value-of select="OstatochnStoimost"/></td><td><xsl:value-of select="OtsenochStoimost"/></td><td><xsl:value-of select="TsenaProdaji"/></td></tr>
          </xsl:for-each>
        </table>
        <table border="1" cellspacing="0" cellpadding="3">
          <tr><th>Группа</th><th>Количество</th><th>Сумма</th></tr>
          <xsl:for-each select="MassaGroupNDS|ItogoGroupNDS">
            <tr><td><xsl:value-of select="GroupName"/></td><td><xsl:value-of select="NumberOfItems"/></td><td><xsl:value-of select="Summ"/></td></tr>
          </xsl:for-each>
        </table>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
