/*
 * Holds the net being edited together with a selection that always belongs to that net. Replacing
 * the net discards the old selection and raises NetChanged. Backup produces a deep copy by cloning
 * the net and re-selecting elements by id. Restore then adopts the backup's net and selection
 * directly, so the pair gives one-step rollback.
 */
using System;
using System.Collections.Generic;
using PNML.Collections;

namespace PNML
  {
  public class PNMLEditState : PNMLUtilities.IRestorable
    {
    public delegate void NetChangedEventHandler(IPNMLNet oldNet,IPNMLNet newNet);
    public event NetChangedEventHandler NetChanged;
    #region Implementation
    /// <summary>
    /// Starts with a fresh empty document, so Net is never null; the Net setter also turns null
    /// into a new document.
    /// </summary>
    IPNMLNet _net = new PNMLDocument(); //< A brnad new empty document.
    /// <summary>
    /// Built over the current _net, and rebuilt whenever the net is replaced.
    /// </summary>
    PNMLSelection _selection;           //< _net but empty. 
    #endregion // Implementation
    
    
    #region Initialization
    public PNMLEditState() 
      { _selection = new PNMLSelection(_net); }
    #endregion // Initialization
    
    
    #region Accessing
    public PNMLEditState Clone()
      { PNMLEditState s = new PNMLEditState();
        // The new state clones the net and then re-selects the matching elements in the clone.
        s.deeplyBecome(Selection);
        return s;
      }
    
    public IPNMLNet                         Net
                                            { get 
                                                {return _net;}
                                              // Assigning the same net does nothing, so the
                                              // selection is kept and no event is raised.
                                              // Assigning a different net replaces the selection
                                              // before NetChanged fires, so handlers already see
                                              // the empty selection.
                                              set 
                                                { if(_net==value)
                                                       return;
                                                  if(value == null)
                                                     value = new PNMLDocument();
                                                  IPNMLNet oldValue = _net;
                                                  _net = value;
                                                  _selection = new PNMLSelection(_net);
                                                  if(NetChanged != null) 
                                                     NetChanged(oldValue,value);
                                                }
                                            }
    /// <summary>
    /// The selection within the net.
    /// </summary>
    public IPNMLSelection                   Selection
                                            { get
                                                { return _selection;}
                                              // The existing selection object is kept and only its
                                              // contents are replaced, so callers holding a
                                              // reference to it see the new elements.
                                              set
                                                { _selection.Clear();
                                                  _selection.AddRange(value);
                                                }
                                            }
    #endregion Accessing

    #region increased access for Rollback
    /// <summary>
    /// Replaces the selwction by the new selection.
    /// </summary>
    /// <param name="s"></param>
    public void ShallowlyBecome(PNMLEditState s)
      { Net = s.Net;
        // If s.Net is already the current net, the setter returns early and s's elements are added
        // to the existing selection rather than to an empty one.
        Selection.AddRange(s.Selection);
      }
    /// <summary>
    /// Replace the selection by a fully new one, 
    /// with new elements matching the original ones.
    /// </summary>
    /// <param name="s"></param>
    private void deeplyBecome(IPNMLSelection s)
      { Net = s.Net.Clone();
        // Each element is matched in the cloned document by its Id. Any exception from the lookup
        // or the add is swallowed, so an element that cannot be matched is simply left out.
        foreach(PNMLElement E in s)
          try { Selection.Add(Net.Document.NetElementByID(E.Id));
              }catch(Exception) {}
      }

    /// <summary>
    /// Outer level rollback with only one Undo.
    /// </summary>
    /// <returns>A complete backup of state.</returns>
    public object Backup()
      { return Clone();
      }
    /// <summary>
    /// The backup's net object is taken over as it is, without copying; it is independent only
    /// because Backup made it through Clone.
    /// </summary>
    public void Restore(object backup)
      { ShallowlyBecome((PNMLEditState)backup);
      }
    #endregion increased access for Rollback
    }
  }
