<?xml version="1.0" encoding="utf-8"?>
<!-- A list printed from its grid: the columns' titles, then each row's cells, or a group's title. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8"/>
  <xsl:template match="/elements">
    <html><body>
      <xsl:for-each select="grid">
        <table border="1" cellspacing="0">
          <tr><xsl:for-each select="column"><th><xsl:value-of select="title"/></th></xsl:for-each></tr>
          <xsl:for-each select="row">
            <tr>
              <xsl:choose>
                <xsl:when test="cell"><xsl:for-each select="cell"><td><xsl:value-of select="text"/></td></xsl:for-each></xsl:when>
                <xsl:otherwise><td colspan="{count(../column)}"><b><xsl:value-of select="text"/></b></td></xsl:otherwise>
              </xsl:choose>
            </tr>
          </xsl:for-each>
        </table>
      </xsl:for-each>
    </body></html>
  </xsl:template>
</xsl:stylesheet>
