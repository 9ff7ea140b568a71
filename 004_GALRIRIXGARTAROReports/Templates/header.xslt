<?xml version="1.0" encoding="utf-8"?>
<!-- A letterhead (Document.type 2, HeaderBO.GetTableByDocumentId): the procedure's manager, then the debtor,
     one line each, empty ones left out. The parameters are the fields of HeaderBO.GetManagerData. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="text" encoding="utf-8"/>
  <!-- 'no' leaves the debtor's lines out (header_manager.xslt). -->
  <xsl:param name="debtor" select="'yes'"/>
  <xsl:template match="/parameters">
    <xsl:call-template name="line"><xsl:with-param name="value" select="ProcedureTitle"/></xsl:call-template>
    <xsl:call-template name="line"><xsl:with-param name="value" select="ManagerName"/></xsl:call-template>
    <xsl:call-template name="line"><xsl:with-param name="value" select="ManagerAdress"/></xsl:call-template>
    <xsl:call-template name="line"><xsl:with-param name="label" select="'тел.: '"/><xsl:with-param name="value" select="ManagerPhone"/></xsl:call-template>
    <xsl:call-template name="line"><xsl:with-param name="label" select="'e-mail: '"/><xsl:with-param name="value" select="ManagerEmail"/></xsl:call-template>
    <xsl:call-template name="line"><xsl:with-param name="value" select="ManagerMemberOf"/></xsl:call-template>
    <xsl:if test="$debtor = 'yes'">
      <xsl:call-template name="line"><xsl:with-param name="value" select="DeptorFullName"/></xsl:call-template>
      <xsl:call-template name="line"><xsl:with-param name="label" select="'ИНН '"/><xsl:with-param name="value" select="DeptorINN"/></xsl:call-template>
      <xsl:call-template name="line"><xsl:with-param name="label" select="'КПП '"/><xsl:with-param name="value" select="DeptorKPP"/></xsl:call-template>
      <xsl:call-template name="line"><xsl:with-param name="value" select="DeptorAdress"/></xsl:call-template>
    </xsl:if>
  </xsl:template>
  <xsl:template name="line">
    <xsl:param name="label"/>
    <xsl:param name="value"/>
    <xsl:if test="normalize-space($value) != ''">
      <xsl:value-of select="concat($label, normalize-space($value))"/><xsl:text>&#13;&#10;</xsl:text>
    </xsl:if>
  </xsl:template>
</xsl:stylesheet>
