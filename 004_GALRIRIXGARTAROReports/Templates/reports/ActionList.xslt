<?xml version="1.0" encoding="utf-8"?>
<!-- Мероприятия (ReportBO.PrintActionList) in its plainest form: a row a record. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8"/>
  <xsl:template match="/parameters">
    <html>
      <head><meta http-equiv="Content-Type" content="text/html; charset=utf-8"/><title>Мероприятия</title></head>
      <body>
        <h3>Мероприятия</h3>
        <table border="1" cellspacing="0" cellpadding="3">
          <tr><th>№</th><th>Должник</th><th>Процедура</th><th>Мероприятие</th><th>Описание</th><th>Выполнено</th><th>Приоритет</th><th>Документов</th></tr>
          <xsl:for-each select="action">
            <tr><td><xsl:value-of select="RecordNumber"/></td><td><xsl:value-of select="d_name"/></td><td><xsl:value-of select="p_name"/></td><td><xsl:value-of select="a_name"/></td><td><xsl:value-of select="a_description"/></td><td><xsl:value-of select="DoneText"/></td><td><xsl:value-of select="a_priority"/></td><td><xsl:value-of select="DocumentCount"/></td></tr>
          </xsl:for-each>
        </table>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
