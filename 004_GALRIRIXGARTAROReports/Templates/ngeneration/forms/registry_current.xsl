<?xml version="1.0" encoding="utf-8"?>
<!-- The current claims' registry (ERegistryCurrent, 004): each queue with its claims and their
     history, every element's values listed under its description. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8"/>
  <xsl:template match="/elements">
    <html><body><xsl:apply-templates select="*"/></body></html>
  </xsl:template>
  <xsl:template match="*[*]">
    <div>
      <xsl:if test="@desc != ''"><p><b><xsl:value-of select="@desc"/></b></p></xsl:if>
      <table border="1" cellspacing="0">
        <xsl:for-each select="*[not(*)]"><tr><td><xsl:value-of select="name()"/></td><td><xsl:value-of select="."/></td></tr></xsl:for-each>
      </table>
      <xsl:apply-templates select="*[*]"/>
    </div>
  </xsl:template>
</xsl:stylesheet>
