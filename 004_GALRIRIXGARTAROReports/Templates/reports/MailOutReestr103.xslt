<?xml version="1.0" encoding="utf-8"?>
<!-- A postal registry's letters (ReportBO.PrintMailRegistry / PrintReestr, template MailOutReestr103) in its plainest form. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8"/>
  <xsl:template match="/parameters">
    <html>
      <head><meta http-equiv="Content-Type" content="text/html; charset=utf-8"/><title>Список внутренних почтовых отправлений (ф. 103)</title></head>
      <body>
        <p><xsl:value-of select="FirstHeader"/></p>
        <p><xsl:value-of select="ManagerTitle"/></p>
        <h3>Список внутренних почтовых отправлений (ф. 103) № <xsl:value-of select="ReestrNumber"/></h3>
        <p><xsl:value-of select="SecondHeader"/></p>
        <table border="1" cellspacing="0" cellpadding="3">
          <tr><th>№</th><th>Исх. №</th><th>Адресат</th><th>Адрес</th><th>Документ</th></tr>
          <xsl:for-each select="reestr">
            <tr><td><xsl:value-of select="RecordNumber"/></td><td><xsl:value-of select="mail_number"/></td><td><xsl:value-of select="sender"/></td><td><xsl:value-of select="sender_address"/></td><td><xsl:value-of select="DocumentName"/></td></tr>
          </xsl:for-each>
        </table>
        <p>Всего отправлений: <xsl:value-of select="ItemCount"/></p>
        <p>Отправитель: <xsl:value-of select="FooterDeptor"/>, индекс <xsl:value-of select="PostIndex"/></p>
        <p><xsl:value-of select="FooterManager"/></p>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
