/*
 * Tab control that can hide its tab strip: with HideTabs on, Multiline is forced true and the page
 * area covers the whole control; otherwise the page area is computed from the strip's size, row
 * count and side.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace BrimeVia.BaseControls
{
[ToolboxBitmap(typeof(System.Windows.Forms.TabControl))]
public class TabControl :  System.Windows.Forms.TabControl
{
  private bool m_HideTabs=false;
  
  [RefreshPropertiesAttribute(RefreshProperties.All),DefaultValue(false)]
  public bool HideTabs
  {
    get
    {
      return m_HideTabs;
    }
    set
    {
      // Returns early on an unchanged value, so UpdateStyles runs only on a real change.
      if( m_HideTabs == value )
        return;
      m_HideTabs = value;
      if( value )
        Multiline = true;
      this.UpdateStyles();
    }
  }
  
  [RefreshPropertiesAttribute(RefreshProperties.All)]
  public new bool Multiline
  {
    get
    {
      // when tabs are hidden we need to be multiline...
      if( HideTabs ) 
        return true;
      else
        return base.Multiline;
    }
    set
    {
      // need to allow Multiline to be set by the designer...
      if( HideTabs )
        base.Multiline = true;
      else
        base.Multiline = value;
    }
  }

  public override System.Drawing.Rectangle DisplayRectangle
  {
    get
    {
      if( HideTabs ) 
        return new System.Drawing.Rectangle(0,0,Width,Height);

      int tabStripHeight ;
      // Top and Bottom are the alignments at or below Bottom; for them the strip's thickness is
      // the item height, for Left and Right the item width.
      if(Alignment <= System.Windows.Forms.TabAlignment.Bottom)
        tabStripHeight = ItemSize.Height;
      else
        tabStripHeight = ItemSize.Width;

      // E.g. item height 18 and two rows give 5+18*2 = 41 for normal tabs, or (3+18)*2 = 42 for
      // button-style tabs.
      if(Appearance == System.Windows.Forms.TabAppearance.Normal)
        tabStripHeight = 5 + tabStripHeight*RowCount;
      else
        tabStripHeight = (3+tabStripHeight)*RowCount;

      switch(Alignment)
      {
        case System.Windows.Forms.TabAlignment.Bottom :
          return new System.Drawing.Rectangle(4,4,Width-8,Height-tabStripHeight-4);
        case System.Windows.Forms.TabAlignment.Left :
          return new System.Drawing.Rectangle(tabStripHeight,4,Width-tabStripHeight-4,Height-8);
        case System.Windows.Forms.TabAlignment.Right :
          return new System.Drawing.Rectangle(4,4,Width-tabStripHeight-4,Height-8);
        // Top alignment: the page starts below the strip, e.g. at y = 41 with height Height-45.
        default :
          return new System.Drawing.Rectangle(4,tabStripHeight,Width-8,Height-tabStripHeight-4);
      }
    }
  }

}
}
