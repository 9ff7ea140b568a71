<?xml version="1.0" encoding="utf-8"?>
<!-- Заключение о наличии (отсутствии) признаков фиктивного и преднамеренного банкротства: the plainest working template; each section is a parameter of the document (Params). -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8"/>
  <xsl:template match="/">
    <html><body>
      <h1>Заключение о наличии (отсутствии) признаков фиктивного и преднамеренного банкротства</h1>
      <p>Период: <xsl:value-of select="//*[@name='preconstructed.FINANALIZ.PERIOD.BEGIN']"/> – <xsl:value-of select="//*[@name='preconstructed.FINANALIZ.PERIOD.END']"/></p>
      <p>Коэффициент абсолютной ликвидности в начале периода: <xsl:value-of select="//*[@name='preconstructed.FICTBANKRUPT.KABL.BEGIN']" disable-output-escaping="yes"/></p>
      <p>Коэффициент абсолютной ликвидности в конце периода: <xsl:value-of select="//*[@name='preconstructed.FICTBANKRUPT.KABL.END']" disable-output-escaping="yes"/></p>
      <p>Изменение коэффициента абсолютной ликвидности: <xsl:value-of select="//*[@name='preconstructed.FICTBANKRUPT.KABL.RATE.DESC']" disable-output-escaping="yes"/></p>
      <p>Коэффициент текущей ликвидности в начале периода: <xsl:value-of select="//*[@name='preconstructed.FICTBANKRUPT.KCURL.BEGIN']" disable-output-escaping="yes"/></p>
      <p>Коэффициент текущей ликвидности в конце периода: <xsl:value-of select="//*[@name='preconstructed.FICTBANKRUPT.KCURL.END']" disable-output-escaping="yes"/></p>
      <p>Вывод о текущей ликвидности: <xsl:value-of select="//*[@name='preconstructed.FICTBANKRUPT.KCURL.CONCLUSION']" disable-output-escaping="yes"/></p>
      <p>Обеспеченность обязательств активами в начале периода: <xsl:value-of select="//*[@name='preconstructed.FICTBANKRUPT.KOBLIGATION_SECURITY.BEGIN']" disable-output-escaping="yes"/></p>
      <p>Обеспеченность обязательств активами в конце периода: <xsl:value-of select="//*[@name='preconstructed.FICTBANKRUPT.KOBLIGATION_SECURITY.END']" disable-output-escaping="yes"/></p>
      <p>Вывод об обеспеченности обязательств: <xsl:value-of select="//*[@name='preconstructed.FICTBANKRUPT.KOBLIGATION_SECURITY.CONCLUSION']" disable-output-escaping="yes"/></p>
      <p>Степень платежеспособности в начале периода: <xsl:value-of select="//*[@name='preconstructed.FICTBANKRUPT.KURRENT_SOLVENCY.BEGIN']" disable-output-escaping="yes"/></p>
      <p>Степень платежеспособности в конце периода: <xsl:value-of select="//*[@name='preconstructed.FICTBANKRUPT.KURRENT_SOLVENCY.END']" disable-output-escaping="yes"/></p>
      <p>Изменение степени платежеспособности: <xsl:value-of select="//*[@name='preconstructed.FICTBANKRUPT.KURRENT_SOLVENCY.RATE.CHANGED']" disable-output-escaping="yes"/></p>
    </body></html>
  </xsl:template>
</xsl:stylesheet>
