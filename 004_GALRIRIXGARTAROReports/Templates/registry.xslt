<?xml version="1.0" encoding="utf-8"?>
<!-- The creditors' registry (document 100, RegistryGenerator): each queue and part of the registry
     with its creditors and their claims, as the REGISTRYNEW parameters give them. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8"/>

  <xsl:template match="/parameters">
    <!-- A builder's third queue is queue 10 (the B parameters); its queue 3 is the fourth. -->
    <xsl:variable name="q3">
      <xsl:choose>
        <xsl:when test="preconstructed_dot_registrynew_dot_is_buildings = 'True'">Четвёртая очередь</xsl:when>
        <xsl:otherwise>Третья очередь</xsl:otherwise>
      </xsl:choose>
    </xsl:variable>
    <html>
      <head>
        <meta http-equiv="Content-Type" content="text/html; charset=utf-8"/>
        <title>Реестр требований кредиторов</title>
      </head>
      <body>
        <h1>Реестр требований кредиторов</h1>
        <p>по состоянию на <xsl:value-of select="preconstructed_dot_registrynew_dot_date"/></p>
        <xsl:call-template name="part">
          <xsl:with-param name="title" select="'Первая очередь'"/>
          <xsl:with-param name="info" select="preconstructed_dot_registrynew_dot_firstqueueinfo"/>
          <xsl:with-param name="claims" select="preconstructed_dot_registrynew_dot_firstqueueclaim"/>
        </xsl:call-template>
        <xsl:call-template name="part">
          <xsl:with-param name="title" select="'Вторая очередь'"/>
          <xsl:with-param name="info" select="preconstructed_dot_registrynew_dot_secondqueueinfo"/>
          <xsl:with-param name="claims" select="preconstructed_dot_registrynew_dot_secondqueueclaim"/>
        </xsl:call-template>
        <xsl:call-template name="part">
          <xsl:with-param name="title" select="'Третья очередь. Требования, обеспеченные залогом'"/>
          <xsl:with-param name="info" select="preconstructed_dot_registrynew_dot_bqueueinfop1"/>
          <xsl:with-param name="claims" select="preconstructed_dot_registrynew_dot_bqueueclaimp1"/>
        </xsl:call-template>
        <xsl:call-template name="part">
          <xsl:with-param name="title" select="'Третья очередь. Требования, не обеспеченные залогом'"/>
          <xsl:with-param name="info" select="preconstructed_dot_registrynew_dot_bqueueinfop2"/>
          <xsl:with-param name="claims" select="preconstructed_dot_registrynew_dot_bqueueclaimp2"/>
        </xsl:call-template>
        <xsl:call-template name="part">
          <xsl:with-param name="title" select="'Третья очередь. Проценты'"/>
          <xsl:with-param name="claims" select="preconstructed_dot_registrynew_dot_bqueueclaimp3"/>
        </xsl:call-template>
        <xsl:call-template name="part">
          <xsl:with-param name="title" select="'Третья очередь. Штрафные санкции'"/>
          <xsl:with-param name="info" select="preconstructed_dot_registrynew_dot_bqueueinfop4"/>
          <xsl:with-param name="claims" select="preconstructed_dot_registrynew_dot_bqueueclaimp4"/>
        </xsl:call-template>
        <xsl:call-template name="part">
          <xsl:with-param name="title" select="concat($q3, '. Требования, обеспеченные залогом')"/>
          <xsl:with-param name="info" select="preconstructed_dot_registrynew_dot_thirdqueueinfop1"/>
          <xsl:with-param name="claims" select="preconstructed_dot_registrynew_dot_thirdqueueclaimp1"/>
        </xsl:call-template>
        <xsl:call-template name="part">
          <xsl:with-param name="title" select="concat($q3, '. Требования, не обеспеченные залогом')"/>
          <xsl:with-param name="info" select="preconstructed_dot_registrynew_dot_thirdqueueinfop2"/>
          <xsl:with-param name="claims" select="preconstructed_dot_registrynew_dot_thirdqueueclaimp2"/>
        </xsl:call-template>
        <xsl:call-template name="part">
          <xsl:with-param name="title" select="concat($q3, '. Проценты')"/>
          <xsl:with-param name="claims" select="preconstructed_dot_registrynew_dot_thirdqueueclaimp3"/>
        </xsl:call-template>
        <xsl:call-template name="part">
          <xsl:with-param name="title" select="concat($q3, '. Штрафные санкции')"/>
          <xsl:with-param name="info" select="preconstructed_dot_registrynew_dot_thirdqueueinfop4"/>
          <xsl:with-param name="claims" select="preconstructed_dot_registrynew_dot_thirdqueueclaimp4"/>
        </xsl:call-template>
      </body>
    </html>
  </xsl:template>

  <!-- One queue or part: its creditors, then its claims; left out when it has neither. -->
  <xsl:template name="part">
    <xsl:param name="title"/>
    <xsl:param name="info" select="/.."/>
    <xsl:param name="claims" select="/.."/>
    <xsl:if test="$info/row or $claims/row">
      <h2><xsl:value-of select="$title"/></h2>
      <xsl:if test="$info/row">
        <table border="1" cellspacing="0">
          <tr><th>№ кредитора</th><th>Кредитор</th><th>Реквизиты</th><th>Адрес</th><th>Примечание</th></tr>
          <xsl:for-each select="$info/row">
            <tr>
              <td><xsl:value-of select="creditor_no"/></td>
              <td><xsl:value-of select="creditor_fio"/></td>
              <td><xsl:value-of select="creditor_rekv"/></td>
              <td><xsl:value-of select="creditor_adr1"/></td>
              <td><xsl:value-of select="note"/></td>
            </tr>
          </xsl:for-each>
        </table>
      </xsl:if>
      <xsl:if test="$claims/row">
        <table border="1" cellspacing="0">
          <tr><th>№ требования</th><th>№ кредитора</th><th>Дата включения</th><th>Сумма</th><th>Требование</th><th>Основание</th><th>Примечание</th></tr>
          <xsl:for-each select="$claims/row">
            <tr>
              <td><xsl:value-of select="claim_no"/></td>
              <td><xsl:value-of select="creditor_no"/></td>
              <td><xsl:value-of select="date_in"/></td>
              <td><xsl:value-of select="claim_sum"/></td>
              <td><xsl:value-of select="claim"/></td>
              <td><xsl:value-of select="reason"/></td>
              <td><xsl:value-of select="note"/></td>
            </tr>
          </xsl:for-each>
        </table>
      </xsl:if>
    </xsl:if>
  </xsl:template>
</xsl:stylesheet>
