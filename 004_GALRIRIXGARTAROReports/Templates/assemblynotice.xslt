<?xml version="1.0" encoding="utf-8"?>
<!-- The notice of a creditors' meeting for the newspaper (documents 10515-10524, one per procedure
     kind and absentee form, AssemblyController.PublishAssemblyNotice). -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8"/>
  <xsl:template match="/parameters">
    <html>
      <head>
        <meta http-equiv="Content-Type" content="text/html; charset=utf-8"/>
        <title>Сообщение о проведении собрания кредиторов</title>
      </head>
      <body>
        <h1>Сообщение о проведении собрания кредиторов</h1>
        <p>Должник: <xsl:value-of select="Deptor_dot_name"/></p>
        <p>Место проведения собрания: <xsl:value-of select="custom_dot_assembly_dot_address"/></p>
        <p><xsl:value-of select="preconstructed_dot_reportdate"/></p>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
