<?xml version="1.0" encoding="UTF-8"?>
<!-- The work plan of a procedure (ReportBO.PrintActionPlan): the procedure's data and its actions
     with their deadlines, as a page Word opens (HTML). -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="UTF-8"/>
  <xsl:template match="/parameters">
    <html>
      <head><meta http-equiv="Content-Type" content="text/html; charset=utf-8"/><title>План работ</title></head>
      <body style="font-family: {font_family}">
        <h2>План работ</h2>
        <p><xsl:value-of select="data/p_name"/>: <xsl:value-of select="data/d_name"/>, <xsl:value-of select="data/d_address"/></p>
        <p><xsl:value-of select="data/app_found"/>
          <xsl:if test="string(data/foundation)"> от <xsl:value-of select="data/foundation"/></xsl:if>
          <xsl:if test="string(data/verdict)"> № <xsl:value-of select="data/verdict"/></xsl:if>:
          <xsl:value-of select="data/judges"/><xsl:if test="string(data/judge)">, судья <xsl:value-of select="data/judge"/></xsl:if></p>
        <p><xsl:value-of select="data/n_manager"/>: <xsl:value-of select="data/manager"/></p>
        <table border="1" cellspacing="0" cellpadding="4">
          <tr><th>№</th><th>Мероприятие</th><th>Срок</th><th>Выполнено</th><th>Рекомендации</th></tr>
          <xsl:for-each select="action">
            <tr>
              <td><xsl:value-of select="RecordNumber"/></td>
              <td><xsl:value-of select="a_name"/></td>
              <td><xsl:value-of select="Deadline_decs"/></td>
              <td><xsl:value-of select="DateDone"/></td>
              <td><xsl:value-of select="Description"/></td>
            </tr>
          </xsl:for-each>
        </table>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
