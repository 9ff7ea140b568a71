<?xml version="1.0" encoding="utf-8"?>
<!-- The orders' journal (ReportBO.PrintMailOrderList) in its plainest form: a row an order. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8"/>
  <xsl:template match="/parameters">
    <html>
      <head><meta http-equiv="Content-Type" content="text/html; charset=utf-8"/><title>Приказы</title></head>
      <body>
        <h3><xsl:value-of select="Header"/></h3>
        <table border="1" cellspacing="0" cellpadding="3">
          <tr><th>№</th><th>Номер</th><th>Документ</th><th>Дата</th></tr>
          <xsl:for-each select="mail">
            <tr><td><xsl:value-of select="RecordNumber"/></td><td><xsl:value-of select="mail_number"/></td><td><xsl:value-of select="document_name"/></td><td><xsl:value-of select="send_date"/></td></tr>
          </xsl:for-each>
        </table>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
