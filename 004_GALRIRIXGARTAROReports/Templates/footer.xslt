<?xml version="1.0" encoding="utf-8"?>
<!-- The footer of a numbered document (document 341, GenerationBO.GenerateFooter): the link to the
     main file and the page number field. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8"/>
  <xsl:template match="/parameters">
    <html>
      <head>
        <meta http-equiv="Content-Type" content="text/html; charset=utf-8"/>
        <xsl:value-of select="preconstructed_dot_footerhead" disable-output-escaping="yes"/>
      </head>
      <body>
        <div style="mso-element:footer" id="f1"><p>Страница <span style="mso-field-code:PAGE">1</span></p></div>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
