<?xml version="1.0" encoding="UTF-8"?>
<!-- The act of handover of the debtor's bank cards (ReportBO.PrintBankCardTransferAct), as HTML for Word. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="UTF-8" indent="yes"/>
  <xsl:template match="/parameters">
    <html>
      <head>
        <meta http-equiv="Content-Type" content="text/html; charset=utf-8"/>
        <title><xsl:value-of select="Header"/></title>
      </head>
      <body style="font-family: {font_family}; font-size: {font_size}pt">
        <h3 style="text-align: center"><xsl:value-of select="Header"/></h3>
        <p style="text-align: right"><xsl:value-of select="ActDate"/></p>
        <p>
          <xsl:value-of select="DeptorFullName"/>
          <xsl:if test="BossName != ''"> в лице <xsl:value-of select="BossName"/></xsl:if>
          передаёт, а арбитражный управляющий <xsl:value-of select="ManagerName"/> принимает следующие банковские карты должника:
        </p>
        <table border="1" cellspacing="0" cellpadding="3" style="border-collapse: collapse; width: 100%">
          <tr><th>№</th><th>Номер карты</th><th>Срок действия</th><th>Банк</th><th>Номер счёта</th></tr>
          <xsl:for-each select="card">
            <tr>
              <td><xsl:value-of select="RecordNumber"/></td>
              <td><xsl:value-of select="card_num"/></td>
              <td><xsl:value-of select="card_exp_date"/></td>
              <td><xsl:value-of select="bank_name"/></td>
              <td><xsl:value-of select="account_num"/></td>
            </tr>
          </xsl:for-each>
        </table>
        <p>Всего передано карт: <xsl:value-of select="count(card)"/></p>
        <table style="width: 100%; margin-top: 40px">
          <tr><td>Передал: ____________________</td><td>Принял: ____________________ <xsl:value-of select="ManagerName"/></td></tr>
        </table>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
