<?xml version="1.0" encoding="utf-8"?>
<!-- The manager's report on the use of the debtor's funds (documents 186 and 444, ManagerFinReportForm
     through ProcedureDocumentHandler): the report date, the outgoing number and the manager's sign
     that the handler fills. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8"/>
  <xsl:template match="/parameters">
    <html>
      <head>
        <meta http-equiv="Content-Type" content="text/html; charset=utf-8"/>
        <title>Отчет об использовании денежных средств должника</title>
      </head>
      <body>
        <p>Исх. № <xsl:value-of select="preconstructed_dot_mail_out"/></p>
        <h1>Отчет арбитражного управляющего об использовании денежных средств должника</h1>
        <p>Должник: <xsl:value-of select="Deptor_dot_name"/></p>
        <p>по состоянию на <xsl:value-of select="preconstructed_dot_reportdate"/></p>
        <p>Арбитражный управляющий ____________ <xsl:value-of select="custom_dot_manager_sign"/></p>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
