<?xml version="1.0" encoding="utf-8"?>
<!-- Карточка кредитора (ReportBO.PrintCreditor) in its plainest form: a line a field. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8"/>
  <xsl:template match="/parameters">
    <html>
      <head><meta http-equiv="Content-Type" content="text/html; charset=utf-8"/><title>Карточка кредитора</title></head>
      <body>
        <h3>Карточка кредитора</h3>
        <p>Кредитор: <xsl:value-of select="CreditorFullName"/></p>
        <p>Руководитель: <xsl:value-of select="Director"/></p>
        <p>Вид: <xsl:value-of select="type"/></p>
        <p>ИНН: <xsl:value-of select="inn"/></p>
        <p>Индекс: <xsl:value-of select="Post_Index"/></p>
        <p>Регион: <xsl:value-of select="RegionFullName"/></p>
        <p>Населённый пункт: <xsl:value-of select="SettlementFullName"/></p>
        <p>Адрес: <xsl:value-of select="a_address"/></p>
        <p>Телефон: <xsl:value-of select="phone"/></p>
        <p>Факс: <xsl:value-of select="fax"/></p>
        <p>Мобильный: <xsl:value-of select="celphone"/></p>
        <p>Паспорт: <xsl:value-of select="Passport"/></p>
        <p>Примечание: <xsl:value-of select="Description"/></p>
        <p>Почтовый индекс: <xsl:value-of select="Post_Index2"/></p>
        <p>Почтовый регион: <xsl:value-of select="RegionFullName2"/></p>
        <p>Почтовый населённый пункт: <xsl:value-of select="SettlementFullName2"/></p>
        <p>Почтовый адрес: <xsl:value-of select="a_address2"/></p>
        <p>Банк: <xsl:value-of select="Bank"/></p>
        <p>Счёт: <xsl:value-of select="AccountNo"/></p>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
