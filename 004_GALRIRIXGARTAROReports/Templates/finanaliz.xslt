<?xml version="1.0" encoding="utf-8"?>
<!-- Анализ финансового состояния должника: the plainest working template; each section is a parameter of the document (Params). -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8"/>
  <xsl:template match="/">
    <html><body>
      <h1>Анализ финансового состояния должника</h1>
      <p>Период: <xsl:value-of select="//*[@name='preconstructed.FINANALIZ.PERIOD.BEGIN']"/> – <xsl:value-of select="//*[@name='preconstructed.FINANALIZ.PERIOD.END']"/></p>
      <p>Единица измерения: <xsl:value-of select="//*[@name='preconstructed.FINANALIZ.UNIT']" disable-output-escaping="yes"/></p>
      <h2>Совокупные активы (пассивы)</h2>
      <xsl:value-of select="//*[@name='preconstructed.FINANALIZ.TF1']" disable-output-escaping="yes"/>
      <h2>Оборотные активы</h2>
      <xsl:value-of select="//*[@name='preconstructed.FINANALIZ.TF3']" disable-output-escaping="yes"/>
      <h2>Собственные средства</h2>
      <xsl:value-of select="//*[@name='preconstructed.FINANALIZ.TF9']" disable-output-escaping="yes"/>
      <h2>Обязательства должника</h2>
      <xsl:value-of select="//*[@name='preconstructed.FINANALIZ.TF10']" disable-output-escaping="yes"/>
      <h2>Выручка нетто</h2>
      <xsl:value-of select="//*[@name='preconstructed.FINANALIZ.TF13']" disable-output-escaping="yes"/>
      <h2>Чистая прибыль (убыток)</h2>
      <xsl:value-of select="//*[@name='preconstructed.FINANALIZ.TF16']" disable-output-escaping="yes"/>
      <h2>Коэффициент абсолютной ликвидности</h2>
      <xsl:value-of select="//*[@name='preconstructed.FINANALIZ.TF17']" disable-output-escaping="yes"/>
      <h2>Коэффициент текущей ликвидности</h2>
      <xsl:value-of select="//*[@name='preconstructed.FINANALIZ.TF18']" disable-output-escaping="yes"/>
      <h2>Показатель обеспеченности обязательств должника его активами</h2>
      <xsl:value-of select="//*[@name='preconstructed.FINANALIZ.TF19']" disable-output-escaping="yes"/>
      <h2>Степень платежеспособности по текущим обязательствам</h2>
      <xsl:value-of select="//*[@name='preconstructed.FINANALIZ.TF20']" disable-output-escaping="yes"/>
      <h2>Коэффициент автономии (финансовой независимости)</h2>
      <xsl:value-of select="//*[@name='preconstructed.FINANALIZ.TF21']" disable-output-escaping="yes"/>
      <h2>Рентабельность активов</h2>
      <xsl:value-of select="//*[@name='preconstructed.FINANALIZ.TF25']" disable-output-escaping="yes"/>
      <h2>Норма чистой прибыли</h2>
      <xsl:value-of select="//*[@name='preconstructed.FINANALIZ.TF26']" disable-output-escaping="yes"/>
    </body></html>
  </xsl:template>
</xsl:stylesheet>
