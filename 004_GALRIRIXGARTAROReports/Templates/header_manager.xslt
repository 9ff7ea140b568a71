<?xml version="1.0" encoding="utf-8"?>
<!-- A letterhead with the manager's lines alone (Document.type 2): header.xslt without the debtor. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:import href="header.xslt"/>
  <xsl:param name="debtor" select="'no'"/>
</xsl:stylesheet>
