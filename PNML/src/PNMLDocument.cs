/*
 * Root of a net document: it is a net itself and also holds the id registry, the roles and the
 * game state. DocIDFor is where objects get a unique id: it records the object in a bijection,
 * subscribes to the object's Deleting event to free the id again, and raises Adding. The
 * constructor registers the document itself first, then raises Creating, then builds the game
 * state. The document also checks workflow structure, such as paths from emitter to collector
 * transitions through case-sensitive places.
 */
using System;
using System.Collections;
using System.IO;
using System.Drawing;
using PNML.Collections;
using PNMLUtilities;

namespace PNML {
    public class PNMLDocument : PNMLNet, IPNMLEnumerable<PNMLObject> {
        public delegate void AddingEventHandler(PNMLObject obj);

        public delegate void CreatingEventHandler(PNMLObject obj);

        public override string kind => "document";

        public override string IdPrefix => "dc";

        public IPNMLEnumerator<PNMLObject> GetEnumerator() => _obj2id.Domain.GetEnumerator();

        public IPNMLsCountable<PNMLRole> Roles => _roles;

        /// <summary>
        /// True only when some role has at least one transition.
        /// </summary>
        public bool HasAssignedRoles {
            get {
                if (_roles.IsEmpty) return false;
                foreach (PNMLRole r in _roles)
                    if (!r.Transitions.IsEmpty)
                        return true;
                return false;
            }
        }

        public IPNMLsRO<PNMLRole> AssignedRoles() {
            var result = new PNMLs<PNMLRole>();
            foreach (PNMLRole r in Roles)
                if (!r.Transitions.IsEmpty)
                    result.Add(r);
            return result;
        }

        public PNMLRole ExistingRoleNamed(string name) {
            foreach (PNMLRole r in Roles)
                if (r.Name == name)
                    return r;
            return null;
        }

        public PNMLRole ExistingOrNewRoleNamed(string name) {
            PNMLRole r = ExistingRoleNamed(name);
            // A new role is created here; its constructor adds it to Roles (through PNMLNet.Add).
            return r ?? new PNMLRole(name, this);
        }

        public override bool IsRecursivelyIn(IPNMLNet net) => false;

        private readonly PNMLBijection<PNMLObject, string> _obj2id = new PNMLBijection<PNMLObject, string>();
        private string _fileName;
        private string _name;
        private string _description;

        /// <summary>
        /// Returns null when no object has this id or when the object is of another kind.
        /// </summary>
        public PNMLElement NetElementByID(string id) {
            object obj = _obj2id.Original(id);
            return obj != null && obj is PNMLElement ? (PNMLElement)_obj2id.Original(id) : null;
        }

        public IPNMLNet NetByID(string id) {
            object obj = _obj2id.Original(id);
            return obj != null && obj is IPNMLNet ? (IPNMLNet)_obj2id.Original(id) : null;
        }

        /// <summary>
        /// An empty idToUse asks for a generated id: the prefix plus the next factory number,
        /// retried until the id is free. A given id that is already taken is also replaced by a
        /// generated one, so the returned id can differ from the one requested and callers must use
        /// the result.
        /// </summary>
        internal string DocIDFor(PNMLObject obj, string idToUse) {
            if (idToUse == "")
                while (_obj2id.Original(idToUse = obj.IdPrefix + objIdFactory.NextId) != null) {}
            while (_obj2id.Original(idToUse) != null)
                idToUse = obj.IdPrefix + objIdFactory.NextId;
            _obj2id.SetOriginal(idToUse, obj);
            obj.Deleting += onDelete;
            AddingEvent?.Invoke(obj);
            return idToUse;
        }

        public override PNMLDocument Document => this;


        public event AddingEventHandler Adding {
            add => AddingEvent += value;
            remove => AddingEvent -= value;
        }

        private AddingEventHandler AddingEvent;

        private static CreatingEventHandler CreatingEvent;

        public static event CreatingEventHandler Creating {
            add => CreatingEvent += value;
            remove => CreatingEvent -= value;
        }

        /// <summary>
        /// The characters replaced when a name is turned into a file name: both directory
        /// separators, the path-list separator and the volume separator.
        /// </summary>
        private static char[] pathSeparatorChars => pathSeparatorChars_res;

        private static readonly char[] pathSeparatorChars_res = new[] {
            Path.DirectorySeparatorChar,
            Path.AltDirectorySeparatorChar,
            Path.PathSeparator,
            Path.VolumeSeparatorChar
        };

        private static string removeIllegalFilenameCharacters(string filename) {
            if (filename == "") return "";
            foreach (char c in invalidPathChars())
                filename = filename.Replace(c, '_');
            return filename;
        }

        private static char[] invalidPathChars() => Path.GetInvalidPathChars();

        private static string removeIllegalPathsepCharacters(string filename) {
            if (string.IsNullOrEmpty(filename)) return "";
            foreach (char c in pathSeparatorChars)
                filename = filename.Replace(c, '_');
            return filename;
        }

        /// <summary>
        /// An explicit file name wins. Otherwise the path is built from Name, with separator and
        /// invalid path characters replaced by underscores. The setter runs only the
        /// invalid-character pass, so a path that is set keeps its directory separators.
        /// </summary>
        public string FilePath {
            get => string.IsNullOrEmpty(_fileName) ? removeIllegalFilenameCharacters(removeIllegalPathsepCharacters(_name)) : _fileName;

            set => _fileName = removeIllegalFilenameCharacters(value);
        }

        public override string Name {
            get => _name;

            set => _name = value;
        }

        public override string Description {
            get => _description;

            set => _description = value;
        }

        /// <summary>
        /// Frees a deleted object's id by mapping it to null, so lookups and DocIDFor treat the id
        /// as unused.
        /// </summary>
        private void onDelete(IDeletable obj) {
            _obj2id.SetOriginal(((PNMLObject)obj).Id, null);
        }


        public override void Clear() {
            base.Clear();
            Roles.Clear();
        }

        public override bool IsEmpty => base.IsEmpty && Roles.IsEmpty;

        /// <summary>
        /// The clone gets the same Id, which is free in the clone's own registry. Roles are rebuilt
        /// with the same names, ids and actor names before CloneKeepingIDs runs, and the game state
        /// is restored last.
        /// </summary>
        public override IPNMLNet Clone() {
            var clone = new PNMLDocument(Id);
            clone.Name = Name;
            clone.Description = Description;
            clone.TryToWriteAsMultipleNets = TryToWriteAsMultipleNets;
            clone.FilePath = FilePath;
            PNMLRole roleClone;
            clone.Roles.Clear();
            foreach (PNMLRole role in Roles) {
                roleClone = new PNMLRole(role.Name, clone, role.Id);
                clone.Roles.Add(roleClone);
                foreach (IPNMLActor actor in role.Actors)
                    roleClone.AddActor(actor.Name);
            }
            CloneKeepingIDs(clone);
            clone._gameState.Restore(_gameState);
            return clone;
        }

        /// <summary>
        /// Builds a successor map linking transition p to o when a case-sensitive place is output
        /// of p and input of o. It then expands breadth-first from all emitters and returns true
        /// when a newly reached transition is a collector. Transitions already reached are not
        /// expanded again, so cycles end. E.g. E→P1→T and T→P2→C with both places cased gives
        /// {E:[T], T:[C]}; round one reaches T, round two reaches C, so true.
        /// </summary>
        private bool someEmitterHasCasedPathToSomeCollector {
            get {
                var path = new Hashtable();
                foreach (PNMLPlace place in AllPlaces())
                    if (place.IsCaseSensitive)
                        foreach (PNMLTransition p in place.PreDerefBag)
                            foreach (PNMLTransition o in place.PostDerefBag) {
                                if (!path.ContainsKey(p))
                                    path.Add(p, new PNMLs<PNMLTransition>());
                                ((PNMLs<PNMLTransition>)path[p]).Add(o);
                            }
                PNMLs<PNMLTransition> frontier = new PNMLs<PNMLTransition>();
                foreach (PNMLTransition t in path.Keys)
                    if (t.IsEmitter)
                        frontier.Add(t);
                PNMLs<PNMLTransition> frontier_n_pre = frontier.Clone(),
                    frontier_n_post;
                do {
                    frontier_n_post = new PNMLs<PNMLTransition>();
                    foreach (PNMLTransition tp in frontier_n_pre)
                        if (path.ContainsKey(tp))
                            foreach (PNMLTransition to in (PNMLs<PNMLTransition>)path[tp])
                                if (!frontier.Contains(to)) {
                                    if (to.IsCollector)
                                        return true;
                                    frontier.Add(to);
                                    frontier_n_post.Add(to);
                                }
                    frontier_n_pre = frontier_n_post;
                } while (!frontier_n_pre.IsEmpty);
                return false;
            }
        }

        /// <summary>
        /// Depth-first search through case-sensitive places only; visited nodes stop cycles, and a
        /// collector is returned even if it was seen before.
        /// </summary>
        private static PNMLTransition findCollector(PNMLs<PNMLNode> visited, PNMLTransition trans) {
            // Depth-first search: the visited set stops cycles, and a collector is returned even
            // if it was seen before.
            if (trans.IsCollector)
                return trans;
            if (visited.Contains(trans))
                return null;
            visited.Add(trans);
            foreach (PNMLPlace p in trans.PostDerefBag) {
                if (visited.Contains(p) || !p.IsCaseSensitive) continue;
                visited.Add(p);
                foreach (PNMLTransition to in p.PostDerefBag) {
                    PNMLTransition col = findCollector(visited, to);
                    if (col != null)
                        return col;
                }
            }
            return null;
        }

        private static bool hasCasedPathToSomeCollector(PNMLTransition trans) =>
            findCollector(new PNMLs<PNMLNode>(), trans) != null;

        /// <summary>
        /// Rejects early when there is no emitter or no collector. A transition that is both counts
        /// only as an emitter here.
        /// </summary>
        public bool HasCasedPathFromEmitterToCollector {
            get {
                int n_emitter = 0;
                int n_collector = 0;
                foreach (PNMLTransition t in AllTransitions())
                    if (t.IsEmitter)
                        n_emitter++;
                    else if (t.IsCollector)
                        n_collector++;
                if (n_emitter == 0 || n_collector == 0) return false;
                return someEmitterHasCasedPathToSomeCollector;
            }
        }

        /// <summary>
        /// Valid only when every transition has an input place or a possible role, every emitter
        /// reaches a collector through case-sensitive places, and there is at least one emitter and
        /// at least one transition with a possible role.
        /// </summary>
        public bool IsValid4WE {
            get {
                bool foundAnyEmitter = false;
                bool foundAnyAssignedRole = false;
                foreach (PNMLTransition t in AllTransitions()) {
                    if (t.PreDerefBag.IsEmpty && t.PossibleRoles.IsEmpty) return false;
                    if (t.IsEmitter) {
                        if (!hasCasedPathToSomeCollector(t)) return false;
                        foundAnyEmitter = true;
                    }
                    if (!t.PossibleRoles.IsEmpty)
                        foundAnyAssignedRole = true;
                }
                return foundAnyEmitter ? foundAnyAssignedRole : false;
            }
        }

        /// <summary>
        /// Sets the center of every net in the document to the empty point.
        /// </summary>
        public void ShiftOriginsToCenter() {
            foreach (IPNMLNet net in Document.AllNets())
                net.Center = Point.Empty;
        }

        private readonly PNMLGameState _gameState;

        public PNMLGameState GameState => _gameState;

        private readonly PNMLs<PNMLRole> _roles = new PNMLs<PNMLRole>();

        private PNMLUtilities.IdFactory objIdFactory => objIdFactory__oidf;

        private readonly PNMLUtilities.IdFactory objIdFactory__oidf = new PNMLUtilities.IdFactory();

        private bool _tryToWriteAsMultipleNets;

        public bool TryToWriteAsMultipleNets {
            get => _tryToWriteAsMultipleNets;
            set => _tryToWriteAsMultipleNets = value;
        }

        private readonly string _id;

        public override string Id => _id;

        public PNMLDocument() : this("") { }

        /// <summary>
        /// The id is assigned before Creating is raised, and the game state is built after it, so
        /// Creating handlers see an id but a null GameState.
        /// </summary>
        public PNMLDocument(string id) {
            _id = DocIDFor(this, id);
            CreatingEvent?.Invoke(this);
            _gameState = new PNMLGameState(this);
        }
    }

}
