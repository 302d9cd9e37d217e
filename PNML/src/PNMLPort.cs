/*
 * Defines an interface node that owns a nested subnet. Each constructor creates a
 * PNMLSubnetInPort, which writes itself into the port's _net, and hooks onDelete so that deleting
 * the port also deletes the subnet. On copy, a new port with a fresh subnet is created and paired
 * in the bijection, and then the inner net is copied into the new subnet with that same bijection.
 */
using PNML.Collections;
using System.Drawing;

namespace PNML
  {
  public sealed class PNMLPort : PNMLHatch, IPNMLSubnetContainer<PNMLPort>
    {
    private PNMLSubnetIn<PNMLPort> _net;
    #region Parts
    /// <summary>
    /// Private and nested so its constructor can set the port's _net during base construction; the
    /// outer assignment then stores the same instance.
    /// </summary>
    private class PNMLSubnetInPort : PNMLSubnetIn<PNMLPort>
      { 
      public PNMLSubnetInPort(PNMLPort page) : base(page)
                                                { page._net = this; }
      public PNMLSubnetInPort(PNMLPort page,string id) : base(page,id)
                                                { page._net = this; }
      }
    #endregion Parts
    #region Constructors
    public PNMLPort(Point center,Size size, IPNMLNet parent) : base(center,size,parent)
      { _net = new PNMLSubnetInPort(this);
        Deleting+= new DeletingEventHandler(onDelete);
      }
    /// <summary>
    /// An empty subid uses the subnet constructor without an id; otherwise the given id is passed
    /// on.
    /// </summary>
    public PNMLPort(Point center,Size size, IPNMLNet parent,string id,string subid) : base(center,size,parent,id)
      { if(subid == "") _net = new PNMLSubnetInPort(this);
        else _net = new PNMLSubnetInPort(this,subid);
        Deleting+= new DeletingEventHandler(onDelete);
      }
    /// <summary>
    /// Removing the handler first means a later Deleting event on this port will not run the subnet
    /// deletion a second time.
    /// </summary>
    private void onDelete(IDeletable d)
      { Deleting -= onDelete; net.Delete();
      }
    #endregion Constructors
    #region IPNMLSubnetContainer<P> Members

    public PNMLSubnetIn<PNMLPort> net
      { get { return _net; }
      }
    #endregion

    #region IPNMLSubnetContainer Members

    public IPNMLSubnet Subnet
      { get { return net; }
      }

    #endregion IPNMLSubnetContainer Members
    #region  overrides
    public override string kind
      { get {return "interface";}
      }
    public override string IdPrefix
      { get { return "if"; }
      }
    public override void Accept(IVisitEPNML visitor)
      { visitor.visitPort(this);
      }
    /// <summary>
    /// The guard returns when this port is already paired in either direction, so shared references
    /// are copied once.
    /// </summary>
    public override void CopyToUsing(IPNMLNet net, PNMLBijection<PNMLElement,PNMLElement> old2new)
      { if(old2new.Of(this) != null || old2new.Original(this) != null) return;
        PNMLPort newPort = new PNMLPort(Center,Dimension,net);
        old2new.SetOf(this,newPort);
        newPort.Name = Name; newPort.Description = Description;
        // this.net is needed because the parameter net shadows the property; the target subnet is
        // the new port's own.
        this.net.CopyToUsing(newPort.net,old2new);
      }
    #endregion
    }
  }
