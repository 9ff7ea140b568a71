<?xml version="1.0" encoding="utf-8"?>
<!-- Карточка должника (ReportBO.PrintDeptor) in its plainest form: a line a field. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8"/>
  <xsl:template match="/parameters">
    <html>
      <head><meta http-equiv="Content-Type" content="text/html; charset=utf-8"/><title>Карточка должника</title></head>
      <body>
        <h3>Карточка должника</h3>
        <p>Должник: <xsl:value-of select="DeptorFullName"/></p>
        <p>Руководитель: <xsl:value-of select="BossName"/></p>
        <p>ИНН: <xsl:value-of select="inn"/></p>
        <xsl:for-each select="bank"><p>Банк: <xsl:value-of select="name"/>, счёт <xsl:value-of select="account"/> <xsl:value-of select="main_account"/></p></xsl:for-each>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
