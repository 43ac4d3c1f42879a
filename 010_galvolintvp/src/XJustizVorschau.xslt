<?xml version="1.0" encoding="UTF-8"?>
<!-- HTML preview of an XJustiz message as XmlFunctions.xml_transform writes it next to the XML (name.htm):
     every element as a heading or a line with its text, nested as in the message. Embedded twice, as the
     basis (E-Klage) and the register (HR) stylesheet. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="UTF-8" indent="yes"/>
  <xsl:template match="/">
    <html>
      <head><title><xsl:value-of select="local-name(*)"/></title></head>
      <body>
        <h1><xsl:value-of select="local-name(*)"/></h1>
        <xsl:apply-templates select="*/*"/>
      </body>
    </html>
  </xsl:template>
  <xsl:template match="*[*]">
    <div style="margin-left:1em">
      <b><xsl:value-of select="local-name()"/></b>
      <xsl:apply-templates select="*"/>
    </div>
  </xsl:template>
  <xsl:template match="*">
    <div style="margin-left:1em"><xsl:value-of select="local-name()"/>: <xsl:value-of select="."/></div>
  </xsl:template>
</xsl:stylesheet>
