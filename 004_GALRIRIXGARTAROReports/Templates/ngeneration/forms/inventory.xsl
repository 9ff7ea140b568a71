<?xml version="1.0" encoding="utf-8"?>
<!-- The inventory of enclosures, form 107 (034's InventoryListElement): one page per letter with its
     addressee, its enclosures, their totals and the sender. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8"/>
  <xsl:template match="/elements">
    <html>
      <head><title>Опись вложения</title></head>
      <body>
        <xsl:for-each select="inventorylist/inventory">
          <div style="page-break-after: always">
            <p align="right">ф. 107</p>
            <h3 align="center">ОПИСЬ ВЛОЖЕНИЯ</h3>
            <p>в <xsl:value-of select="namecontainer"/></p>
            <p>Куда: <xsl:value-of select="toaddress"/></p>
            <p>Кому: <xsl:value-of select="toname"/></p>
            <table border="1" cellspacing="0" cellpadding="3">
              <tr><th>№ п/п</th><th>Наименование предметов</th><th>Количество предметов</th><th>Объявленная ценность, руб.</th></tr>
              <xsl:for-each select="enclosure">
                <tr><td><xsl:value-of select="number"/></td><td><xsl:value-of select="subject"/></td>
                  <td><xsl:value-of select="count"/></td><td><xsl:value-of select="declaredvalue"/></td></tr>
              </xsl:for-each>
              <tr><td></td><td>Итого</td><td><xsl:value-of select="itemcount"/></td><td><xsl:value-of select="itemdeclvalue"/></td></tr>
            </table>
            <xsl:for-each select="sender">
              <p>Отправитель: <xsl:value-of select="sendername"/> ________________</p>
            </xsl:for-each>
            <p>Проверил: ________________</p>
          </div>
        </xsl:for-each>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
