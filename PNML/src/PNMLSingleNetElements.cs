/*
 * Keeps only elements from one net: nulls are ignored, and an element is accepted only while the
 * list is empty, has no container, or matches the current container.
 */
using PNML.Collections;

namespace PNML {
  public class PNMLSingleNetElements : PNMLs<PNMLElement> {
    private IPNMLNet _container;
    public IPNMLNet Container { get { return _container; } }
    
    public PNMLSingleNetElements(IPNMLNet net) : base() { _container = net; }

    public override void Add(PNMLElement elem) {
      if (elem == null) return;
      if (_container == null 
          || IsEmpty || elem.Container == _container) {
        base.Add(elem);
        _container = elem.Container; } }
  }

}
