<?xml version="1.0" encoding="utf-8"?>
<!-- The manager's report of a procedure kind (documents 50, 461, 435, 436; the report preview's letters
     take their names; 76, the external manager's report the meeting page offers): the debtor, the date and the outgoing number. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8"/>
  <xsl:template match="/parameters">
    <html>
      <head>
        <meta http-equiv="Content-Type" content="text/html; charset=utf-8"/>
        <title>Отчет арбитражного управляющего</title>
      </head>
      <body>
        <p>Исх. № <xsl:value-of select="preconstructed_dot_mail_out"/></p>
        <h1>Отчет арбитражного управляющего</h1>
        <p>Должник: <xsl:value-of select="Deptor_dot_name"/></p>
        <p><xsl:value-of select="preconstructed_dot_reportdate"/></p>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
