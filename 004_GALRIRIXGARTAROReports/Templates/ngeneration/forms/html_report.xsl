<?xml version="1.0" encoding="utf-8"?>
<!-- A report given as HTML (CRawHtml: its title and its body). -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8"/>
  <xsl:template match="/elements">
    <html>
      <head><title><xsl:value-of select="html/style"/></title></head>
      <body><xsl:copy-of select="html/body/node()"/></body>
    </html>
  </xsl:template>
</xsl:stylesheet>
