<?xml version="1.0" encoding="utf-8"?>
<!-- The register of claims for the transfer of residential premises, or its extract for one creditor
     (ERegistryBuildings, 004): for each building its creditors, its claims, their history and its totals. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8"/>
  <xsl:template match="/elements">
    <html>
      <head><title>Реестр требований о передаче жилых помещений</title></head>
      <body>
        <xsl:for-each select="registry_buildings">
          <h3 align="center">
            <xsl:choose>
              <xsl:when test="is_extract = 'True'">Выписка из реестра требований о передаче жилых помещений для кредитора <xsl:value-of select="creditorname"/></xsl:when>
              <xsl:otherwise>Реестр требований о передаче жилых помещений</xsl:otherwise>
            </xsl:choose>
          </h3>
          <p align="center">по состоянию на <xsl:value-of select="registry_date"/></p>
          <xsl:if test="close_date != ''"><p>Дата закрытия реестра: <xsl:value-of select="close_date"/></p></xsl:if>
          <xsl:for-each select="building">
            <h4><xsl:value-of select="index"/>. <xsl:value-of select="nameaddress"/></h4>
            <p>Раздел 1. Сведения о кредиторах</p>
            <table border="1" cellspacing="0" cellpadding="3">
              <tr><th>№</th><th>Дата</th><th>Номер кредитора</th><th>Кредитор</th><th>Реквизиты</th><th>Адрес</th><th>Почтовый адрес</th><th>Банковские реквизиты</th><th>Основания изменений</th></tr>
              <xsl:for-each select="buildingcreditor[show='True']">
                <tr><td><xsl:value-of select="num_line"/></td><td><xsl:value-of select="date"/></td><td><xsl:value-of select="number"/></td><td><xsl:value-of select="name"/></td>
                  <td><xsl:value-of select="requisites"/></td><td><xsl:value-of select="reg_address"/></td><td><xsl:value-of select="post_address"/></td>
                  <td><xsl:value-of select="bankaccount"/></td><td><xsl:value-of select="change_grounds"/></td></tr>
              </xsl:for-each>
            </table>
            <p>Раздел 2. Сведения о требованиях</p>
            <table border="1" cellspacing="0" cellpadding="3">
              <tr><th>№</th><th>Дата</th><th>Номер кредитора</th><th>Номер требования</th><th>Основание</th><th>Помещение</th><th>Уплачено</th><th>Не уплачено</th><th>Основание включения</th><th>Основания изменений</th></tr>
              <xsl:for-each select="buildingclaim[show='True']">
                <tr><td><xsl:value-of select="num_line"/></td><td><xsl:value-of select="date"/></td><td><xsl:value-of select="creditor_number"/></td><td><xsl:value-of select="number"/></td>
                  <td><xsl:value-of select="grounds"/></td><td><xsl:value-of select="building_info"/></td><td><xsl:value-of select="building_sum_paid"/></td>
                  <td><xsl:value-of select="building_sum_rest"/></td><td><xsl:value-of select="reason"/></td><td><xsl:value-of select="change_grounds"/></td></tr>
              </xsl:for-each>
            </table>
            <p>Раздел 3. Сведения о погашении и исключении требований</p>
            <table border="1" cellspacing="0" cellpadding="3">
              <tr><th>№</th><th>Номер кредитора</th><th>Номер требования</th><th>Дата включения</th><th>Дата погашения</th><th>Основание погашения</th><th>Дата исключения</th><th>Основание исключения</th><th>Основания изменений</th></tr>
              <xsl:for-each select="buildingclaimhistory[show='True']">
                <tr><td><xsl:value-of select="num_line"/></td><td><xsl:value-of select="creditor_number"/></td><td><xsl:value-of select="claim_number"/></td><td><xsl:value-of select="date_in"/></td>
                  <td><xsl:value-of select="ret_date"/></td><td><xsl:value-of select="ret_grounds"/></td><td><xsl:value-of select="exclude_date"/></td>
                  <td><xsl:value-of select="exclude_grounds"/></td><td><xsl:value-of select="change_grounds"/></td></tr>
              </xsl:for-each>
            </table>
            <xsl:for-each select="buildingsummary">
              <p>Кредиторов: <xsl:value-of select="creditor_count"/>; требований: <xsl:value-of select="claim_count"/>; уплачено: <xsl:value-of select="sum_paid"/>;
                не уплачено: <xsl:value-of select="sum_rest"/>; исключено: <xsl:value-of select="excluded_count"/>; погашено: <xsl:value-of select="paidoff_count"/></p>
            </xsl:for-each>
          </xsl:for-each>
          <p>Реестродержатель: <xsl:choose><xsl:when test="is_old_holder = 'True'"><xsl:value-of select="old_holder_name"/></xsl:when><xsl:otherwise><xsl:value-of select="manager_name"/></xsl:otherwise></xsl:choose> ________________</p>
          <!-- The footer, which the print takes off the written file (ComBO.DeleteFooterFromRegistryBuilding:
               the last table and the line before it). -->
          <p>&#160;</p>
          <table><tr><td>Реестр требований о передаче жилых помещений на <xsl:value-of select="registry_date"/></td></tr></table>
        </xsl:for-each>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
