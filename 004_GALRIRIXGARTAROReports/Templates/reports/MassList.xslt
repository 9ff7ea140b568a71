<?xml version="1.0" encoding="utf-8"?>
<!-- Конкурсная масса (ReportBO.PrintMassList) in its plainest form: a row a record. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8"/>
  <xsl:template match="/parameters">
    <html>
      <head><meta http-equiv="Content-Type" content="text/html; charset=utf-8"/><title>Конкурсная масса</title></head>
      <body>
        <h3>Конкурсная масса</h3>
        <table border="1" cellspacing="0" cellpadding="3">
          <tr><th>№</th><th>Наименование</th><th>Количество</th><th>Валюта</th><th>Балансовая стоимость</th><th>Оценочная стоимость</th><th>Примечание</th></tr>
          <xsl:for-each select="mass">
            <tr><td><xsl:value-of select="RecordNumber"/></td><td><xsl:value-of select="name"/></td><td><xsl:value-of select="quantity"/></td><td><xsl:value-of select="valuta"/></td><td><xsl:value-of select="price_balance"/></td><td><xsl:value-of select="price_estimation"/></td><td><xsl:value-of select="comment"/></td></tr>
          </xsl:for-each>
        </table>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
