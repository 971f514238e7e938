<?xml version="1.0" encoding="utf-8"?>
<!-- Shows an EVENT_INSTANCE (EVENTDATA) document as an HTML table, with its T-SQL command below. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" indent="yes"/>
  <xsl:template match="/EVENT_INSTANCE">
    <html>
      <body style="font-family: Verdana, sans-serif; font-size: 10pt">
        <h3><xsl:value-of select="EventType"/></h3>
        <table border="1" cellpadding="3" style="border-collapse: collapse">
          <xsl:for-each select="*[local-name() != 'TSQLCommand']">
            <tr>
              <th align="left"><xsl:value-of select="local-name()"/></th>
              <td><xsl:value-of select="."/></td>
            </tr>
          </xsl:for-each>
          <xsl:for-each select="TSQLCommand/SetOptions/@*">
            <tr>
              <th align="left"><xsl:value-of select="local-name()"/></th>
              <td><xsl:value-of select="."/></td>
            </tr>
          </xsl:for-each>
        </table>
        <h4>CommandText</h4>
        <pre><xsl:value-of select="TSQLCommand/CommandText"/></pre>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
