<?xml version="1.0" encoding="utf-8"?>
<!-- The manager's proposal on the order, terms and conditions of the sale of the debtor's property
     that the meeting page offers (documents 10170 by auction, 10296 by public offer, 10304 not
     electronically): the debtor and the property to be sold. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8"/>
  <xsl:template match="/parameters">
    <xsl:variable name="way">
      <xsl:choose>
        <xsl:when test="document_template_number = '10296'">путем публичного предложения</xsl:when>
        <xsl:when test="document_template_number = '10304'">не в электронной форме</xsl:when>
        <xsl:otherwise>на электронных торгах в форме аукциона</xsl:otherwise>
      </xsl:choose>
    </xsl:variable>
    <html>
      <head>
        <meta http-equiv="Content-Type" content="text/html; charset=utf-8"/>
        <title>Предложение о порядке, сроках и условиях продажи имущества должника</title>
      </head>
      <body>
        <h1>Предложение о порядке, сроках и условиях продажи имущества должника</h1>
        <p>Должник: <xsl:value-of select="Deptor_dot_name"/></p>
        <p>Имущество должника продается <xsl:value-of select="$way"/>.</p>
        <div><xsl:copy-of select="preconstructed_dot_itemlist_dot_table/node()"/></div>
        <p><xsl:value-of select="preconstructed_dot_reportdate"/></p>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
