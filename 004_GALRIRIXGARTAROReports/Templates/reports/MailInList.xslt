<?xml version="1.0" encoding="utf-8"?>
<!-- The incoming mail's journal (ReportBO.PrintMailInList) in its plainest form: a row a letter. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8"/>
  <xsl:template match="/parameters">
    <html>
      <head><meta http-equiv="Content-Type" content="text/html; charset=utf-8"/><title>Входящая корреспонденция</title></head>
      <body>
        <h3>Входящая корреспонденция</h3>
        <table border="1" cellspacing="0" cellpadding="3">
          <tr><th>№</th><th>Вх. №</th><th>Отправитель</th><th>Документ</th><th>Отправлено</th><th>Получено</th></tr>
          <xsl:for-each select="mail">
            <tr><td><xsl:value-of select="RecordNumber"/></td><td><xsl:value-of select="mail_number"/></td><td><xsl:value-of select="sender"/></td><td><xsl:value-of select="document_name"/></td><td><xsl:value-of select="send_date"/></td><td><xsl:value-of select="receipt_date"/></td></tr>
          </xsl:for-each>
        </table>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
