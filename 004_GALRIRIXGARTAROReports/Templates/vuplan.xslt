<?xml version="1.0" encoding="utf-8"?>
<!-- План внешнего управления: the plainest working template; each section is a parameter of the document (Params). -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8"/>
  <xsl:template match="/">
    <html><body>
      <h1>План внешнего управления</h1>
      <p>Период: <xsl:value-of select="//*[@name='preconstructed.FINANALIZ.PERIOD.BEGIN']"/> – <xsl:value-of select="//*[@name='preconstructed.FINANALIZ.PERIOD.END']"/></p>
      <h2>Активы должника</h2>
      <xsl:value-of select="//*[@name='preconstructed.VUPLAN.ASSETS.ALL']" disable-output-escaping="yes"/>
      <h2>Кредиторы должника</h2>
      <xsl:value-of select="//*[@name='preconstructed.VUPLAN.CREDITORS']" disable-output-escaping="yes"/>
      <p>Ставка рефинансирования: <xsl:value-of select="//*[@name='preconstructed.VUPLAN.REFINANCING.RATE']" disable-output-escaping="yes"/></p>
      <h2>Проценты, начисляемые на сумму требований кредиторов</h2>
      <xsl:value-of select="//*[@name='preconstructed.VUPLAN.PENALTIES']" disable-output-escaping="yes"/>
      <p>Изменение внеоборотных активов: <xsl:value-of select="//*[@name='preconstructed.VUPLAN.PERMANENT_ASSETS.CHANGE.DESC']" disable-output-escaping="yes"/></p>
      <p>Изменение внеоборотных активов, %: <xsl:value-of select="//*[@name='preconstructed.VUPLAN.PERMANENT_ASSETS.CHANGE.VALUE_PERCENT']" disable-output-escaping="yes"/></p>
    </body></html>
  </xsl:template>
</xsl:stylesheet>
