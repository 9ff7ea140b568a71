<?xml version="1.0" encoding="utf-8"?>
<!-- The creditors' register the meeting page offers (document 37): the debtor, the number of its
     creditors and the sum of their claims as of the date made. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8"/>
  <xsl:template match="/parameters">
    <html>
      <head>
        <meta http-equiv="Content-Type" content="text/html; charset=utf-8"/>
        <title>Реестр кредиторов</title>
      </head>
      <body>
        <h1>Реестр кредиторов</h1>
        <p>Должник: <xsl:value-of select="Deptor_dot_name"/></p>
        <p>Количество кредиторов: <xsl:value-of select="preconstructed_dot_creditor_dot_count"/></p>
        <p>Сумма требований: <xsl:value-of select="preconstructed_dot_creditor_dot_total_sum"/></p>
        <p><xsl:value-of select="preconstructed_dot_reportdate"/></p>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
