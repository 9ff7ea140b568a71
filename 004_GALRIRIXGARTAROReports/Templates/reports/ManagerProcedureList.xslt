<?xml version="1.0" encoding="utf-8"?>
<!-- Процедуры (ReportBO.PrintManagerProcedureList) in its plainest form: a row a record. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8"/>
  <xsl:template match="/parameters">
    <html>
      <head><meta http-equiv="Content-Type" content="text/html; charset=utf-8"/><title>Процедуры</title></head>
      <body>
        <h3>Процедуры</h3>
        <table border="1" cellspacing="0" cellpadding="3">
          <tr><th>№</th><th>Должник</th><th>Процедура</th><th>Начало</th><th>Окончание</th><th>Закрыта</th></tr>
          <xsl:for-each select="procedure">
            <tr><td><xsl:value-of select="RecordNumber"/></td><td><xsl:value-of select="d_name"/></td><td><xsl:value-of select="p_name"/></td><td><xsl:value-of select="procedure_start"/></td><td><xsl:value-of select="procedure_finish"/></td><td><xsl:value-of select="closed"/></td></tr>
          </xsl:for-each>
        </table>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
