/*
 * Tidies a menu tree after its items have been shown or hidden. A recursive pass hides submenus
 * with nothing visible, hides leading separators and keeps only the first of several adjacent
 * separators. A final backward pass then hides trailing separators. The method returns whether the
 * menu has anything visible.
 */
namespace BririBex
{
	public sealed class Utilities
	{
		// Corrects the visibility of the separator en submenu elements in a System.Windows.Forms.Menu
		public static bool CorrectSeparatorVisibility(System.Windows.Forms.Menu m)
		{
			bool result = false;
			bool allSeparatorsAreInvisible = true;
			bool menuHasVisibleChildren;
			foreach(System.Windows.Forms.MenuItem i in m.MenuItems)
			{
				if(i.IsParent)
				{
					menuHasVisibleChildren = CorrectSeparatorVisibility(i);
					i.Visible = menuHasVisibleChildren;
					if(menuHasVisibleChildren)
						allSeparatorsAreInvisible = false;
					result = (result || menuHasVisibleChildren);
				}
				else
					if(i.Text == "-")
				{
					// The flag starts true, so a leading separator is hidden. After a separator is
					// shown the flag is set again, so for items A, -, -, B only the first
					// separator stays visible.
					if(allSeparatorsAreInvisible)
						i.Visible = false;
					else
					{
						i.Visible = true;
						allSeparatorsAreInvisible = true;// it was false before we discovered this separator!
						result = true;
					}
				}
				else
					if(i.Visible)
				{
					allSeparatorsAreInvisible = false;
					result = true;
				}
			}
			{// hides trailing separators
				int k;
				System.Windows.Forms.MenuItem mi;
				// Walks back from the end and hides separators until the first visible
				// non-separator item.
				for(k = m.MenuItems.Count - 1; k >= 0; k--)
				{
					mi = m.MenuItems[k];
					if (mi.Text == "-")
						mi.Visible = false;
					else if (mi.Visible)
						break;
				}
				return result;
			}	
		}
	}
}
