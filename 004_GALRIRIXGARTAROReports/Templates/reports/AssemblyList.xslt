<?xml version="1.0" encoding="utf-8"?>
<!-- Собрания кредиторов (ReportBO.ManagerAssemblyPrint) in its plainest form: the meetings of each procedure, then the next days. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8"/>
  <xsl:template match="/parameters">
    <html>
      <head><meta http-equiv="Content-Type" content="text/html; charset=utf-8"/><title>Собрания кредиторов</title></head>
      <body>
        <h3>Собрания кредиторов</h3>
        <xsl:for-each select="procedures/procedure">
          <p><xsl:value-of select="@name"/></p>
          <xsl:for-each select="assembly"><p>Собрание <xsl:value-of select="@date"/> <xsl:value-of select="@time"/></p></xsl:for-each>
        </xsl:for-each>
        <xsl:for-each select="dates/month">
          <p><xsl:value-of select="@name"/>: <xsl:for-each select="date"><xsl:value-of select="."/><xsl:if test="@holiday"> (вых.)</xsl:if>; </xsl:for-each></p>
        </xsl:for-each>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
