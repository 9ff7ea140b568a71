<?xml version="1.0" encoding="utf-8"?>
<!-- A bulletin of one agenda item for one creditor (the bulletins of the meeting's package 209,
     the bulletin kinds DBCommon.BulletinName names and 421, the one the meeting page offers): GenerationBO.GenerateParamsForBulletins fills
     the creditor and the agenda item. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8"/>
  <xsl:template match="/parameters">
    <html>
      <head>
        <meta http-equiv="Content-Type" content="text/html; charset=utf-8"/>
        <title>Бюллетень для голосования</title>
      </head>
      <body>
        <h1>Бюллетень для голосования</h1>
        <p>Должник: <xsl:value-of select="Deptor_dot_name"/></p>
        <p>Участник собрания: <xsl:value-of select="custom_dot_creditor_dot_name"/></p>
        <p>Вопрос <xsl:value-of select="custom_dot_agenda_dot_number"/>: <xsl:value-of select="custom_dot_agenda_dot_name"/></p>
        <p>«За» ____ «Против» ____ «Воздержался» ____</p>
        <p><xsl:value-of select="preconstructed_dot_reportdate"/></p>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
