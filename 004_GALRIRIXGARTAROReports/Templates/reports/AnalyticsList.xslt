<?xml version="1.0" encoding="utf-8"?>
<!-- Проверка контрагентов (ReportBO.PrintAnalyticsList) in its plainest form: a row a record. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8"/>
  <xsl:template match="/parameters">
    <html>
      <head><meta http-equiv="Content-Type" content="text/html; charset=utf-8"/><title>Проверка контрагентов</title></head>
      <body>
        <h3>Проверка контрагентов</h3>
        <table border="1" cellspacing="0" cellpadding="3">
          <tr><th>№</th><th>Тип</th><th>Наименование</th><th>ИНН</th><th>ОГРН</th><th>Статус</th><th>Начало</th><th>Окончание</th></tr>
          <xsl:for-each select="analytics">
            <tr><td><xsl:value-of select="RecordNumber"/></td><td><xsl:value-of select="type"/></td><td><xsl:value-of select="name"/></td><td><xsl:value-of select="inn"/></td><td><xsl:value-of select="ogrn"/></td><td><xsl:value-of select="status"/></td><td><xsl:value-of select="date_start"/></td><td><xsl:value-of select="date_complete"/></td></tr>
          </xsl:for-each>
        </table>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
