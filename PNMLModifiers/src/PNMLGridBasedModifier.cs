/*
 * Base for modifiers that need a grid. The grid is fetched from a provider delegate on every
 * access, so later changes to the grid are seen.
 */
using PNML;
using Drawing;

namespace PNMLModifiers
{
	public abstract class PNMLGridBasedModifier : PNMLModifier
	{
		private readonly GridProvider _gridProvider;
		private static Grid dummyGridProvider() 
		{
			return new Grid(new System.Drawing.Size(),new System.Drawing.Size(),new System.Drawing.Size()); 
		}
		protected Grid Grid { get { return _gridProvider(); } }
		protected PNMLGridBasedModifier(GridProvider g)
		{ 
			// A null provider falls back to a grid built from three empty sizes.
			_gridProvider=new GridProvider(dummyGridProvider); 
			if(g!=null) 
				_gridProvider=g; 
		}
	}
}
