/*
 * Defines a subprocess node that owns a nested subnet. Each constructor creates a PNMLSubnetBlock,
 * whose constructor stores itself in the page's _net. Each constructor also subscribes onDelete,
 * so deleting the page deletes the subnet as well. Copying builds a new page with its own empty
 * subnet and records the pairing, then copies the inner net into that subnet using the same
 * bijection.
 */
using PNML.Collections;
using System.Drawing;

namespace PNML
  {
  public sealed class PNMLPage : PNMLProcess, IPNMLSubnetContainer<PNMLPage>
    {
    private PNMLSubnetIn<PNMLPage> _net;
    #region Parts
    /// <summary>
    /// Nested so it can write the page's private _net while the base constructor is still running;
    /// the outer constructor then assigns the same object again.
    /// </summary>
    private class PNMLSubnetBlock : PNMLSubnetIn<PNMLPage>
      { public PNMLSubnetBlock(PNMLPage page) : base(page)
                                                { page._net = this; }
        public PNMLSubnetBlock(PNMLPage page,string id) : base(page,id)
                                                { page._net = this; }
      }
    #endregion Parts
    #region Constructors
    public PNMLPage(Point center,Size size, IPNMLNet parent) : base(center,size,parent)
      { _net = new PNMLSubnetBlock(this);
        Deleting+= new DeletingEventHandler(onDelete);
      }
    /// <summary>
    /// An empty subid leaves the subnet to the base's default id handling; any other value becomes
    /// the subnet's id.
    /// </summary>
    public PNMLPage(Point center,Size size, IPNMLNet parent,string id,string subid) : base(center,size,parent,id)
      { if(subid == "")
             _net = new PNMLSubnetBlock(this);
        else _net = new PNMLSubnetBlock(this,subid);
        Deleting+= new DeletingEventHandler(onDelete);
      }
    /// <summary>
    /// The handler detaches itself first, so a later Deleting event on this page will not delete
    /// the subnet again.
    /// </summary>
    private void onDelete(IDeletable d)
      { Deleting -= onDelete; net.Delete();
      }
    #endregion Constructors
    #region IPNMLSubnetContainer<P> Members

    public PNMLSubnetIn<PNMLPage> net
      { get { return _net; }
      }
    #endregion

    #region IPNMLSubnetContainer Members

    public IPNMLSubnet Subnet
      { get { return net; }
      }

    #endregion
    #region  overrides
    public override string kind
      { get {return "subprocess";}
      }
    public override string IdPrefix
      { get { return "pg"; }
      }
    public override void Accept(IVisitEPNML visitor)
      { visitor.visitPage(this);
      }
    /// <summary>
    /// Pages already copied, and copies made during this pass, are skipped.
    /// </summary>
    public override void CopyToUsing(IPNMLNet net, PNMLBijection<PNMLElement,PNMLElement> old2new)
      { if(old2new.Of(this) != null || old2new.Original(this) != null) return;
        PNMLPage newPage = new PNMLPage(Center,Dimension,net);
        old2new.SetOf(this,newPage);
        newPage.Name = Name; newPage.Description = Description;
        // The parameter named net hides the property, so this.net is required to reach this page's
        // own subnet.
        this.net.CopyToUsing(newPage.net,old2new);
      }
    #endregion
    }
  }
