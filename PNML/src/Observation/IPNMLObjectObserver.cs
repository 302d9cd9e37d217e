/*
 * Observers are plain delegates that receive the changed object; an observatory both accepts
 * attached observers and supplies its own updater delegate.
 */
namespace PNML.Observation
  {
  public delegate void PNMLObjectObserver(PNMLObject obj);

  public interface IPNMLObjectObserverProvider
    { PNMLObjectObserver Updater();
    }

  public interface IPNMLObjectObservable
    { void Attach(PNMLObjectObserver obs);
      void Detach(PNMLObjectObserver obs);
    }

  public interface IPNMLObjectObservatory : IPNMLObjectObservable, IPNMLObjectObserverProvider
    {
    }
  }
