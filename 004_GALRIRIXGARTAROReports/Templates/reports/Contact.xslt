<?xml version="1.0" encoding="utf-8"?>
<!-- Карточка контакта (ReportBO.PrintContact) in its plainest form: a line a field. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8"/>
  <xsl:template match="/parameters">
    <html>
      <head><meta http-equiv="Content-Type" content="text/html; charset=utf-8"/><title>Карточка контакта</title></head>
      <body>
        <h3>Карточка контакта</h3>
        <p>Наименование: <xsl:value-of select="ContactFullName"/></p>
        <p>Тип: <xsl:value-of select="ContactTypeName"/></p>
        <p>Банк: <xsl:value-of select="Bank"/></p>
        <p>БИК: <xsl:value-of select="bank_bik"/></p>
        <p>Корр. счёт: <xsl:value-of select="bank_korrschet"/></p>
        <p>Банк получателя: <xsl:value-of select="bank_name"/></p>
        <p>Счёт: <xsl:value-of select="bank_schet"/></p>
        <p>ИНН: <xsl:value-of select="inn"/></p>
        <p>КПП: <xsl:value-of select="kpp"/></p>
        <p>Индекс: <xsl:value-of select="Post_Index"/></p>
        <p>Регион: <xsl:value-of select="RegionFullName"/></p>
        <p>Населённый пункт: <xsl:value-of select="SettlementFullName"/></p>
        <p>Адрес: <xsl:value-of select="a_address"/></p>
        <p>Код: <xsl:value-of select="Phone_Code"/></p>
        <p>Телефон: <xsl:value-of select="phone"/></p>
        <p>Факс: <xsl:value-of select="fax"/></p>
        <p>Мобильный: <xsl:value-of select="celphone"/></p>
        <p>Примечание: <xsl:value-of select="description"/></p>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
