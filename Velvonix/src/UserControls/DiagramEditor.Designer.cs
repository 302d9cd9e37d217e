namespace Velvonix.UserControls
{
    partial class DiagramEditor
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.netMenu = new System.Windows.Forms.ContextMenu();
            this.net_properties = new System.Windows.Forms.MenuItem();
            this.miPropertyGridNet = new System.Windows.Forms.MenuItem();
            this.miSep1 = new System.Windows.Forms.MenuItem();
            this.miUpToSupernet = new System.Windows.Forms.MenuItem();
            this.miSepZ = new System.Windows.Forms.MenuItem();
            this.miPasteHere = new System.Windows.Forms.MenuItem();
            this.miCenterHere = new System.Windows.Forms.MenuItem();
            this.miCenterOnDiagram = new System.Windows.Forms.MenuItem();
            this.elemMenu = new System.Windows.Forms.ContextMenu();
            this.miProperties = new System.Windows.Forms.MenuItem();
            this.miPropertyGridElement = new System.Windows.Forms.MenuItem();
            this.miSepL = new System.Windows.Forms.MenuItem();
            this.miCopy = new System.Windows.Forms.MenuItem();
            this.miCut = new System.Windows.Forms.MenuItem();
            this.miDelete = new System.Windows.Forms.MenuItem();
            this.miSepK = new System.Windows.Forms.MenuItem();
            this.miAddPoint = new System.Windows.Forms.MenuItem();
            this.miRemovePoint = new System.Windows.Forms.MenuItem();
            this.miRemovePoints = new System.Windows.Forms.MenuItem();
            this.miSep2 = new System.Windows.Forms.MenuItem();
            this.miInvertFlow = new System.Windows.Forms.MenuItem();
            this.miSepA = new System.Windows.Forms.MenuItem();
            this.miInflow = new System.Windows.Forms.MenuItem();
            this.miBiflow = new System.Windows.Forms.MenuItem();
            this.miOutflow = new System.Windows.Forms.MenuItem();
            this.miInhibitor = new System.Windows.Forms.MenuItem();
            this.miReset = new System.Windows.Forms.MenuItem();
            this.miCreator = new System.Windows.Forms.MenuItem();
            this.miReader = new System.Windows.Forms.MenuItem();
            this.miUpdater = new System.Windows.Forms.MenuItem();
            this.miDeleter = new System.Windows.Forms.MenuItem();
            this.miSepE = new System.Windows.Forms.MenuItem();
            this.miTimed = new System.Windows.Forms.MenuItem();
            this.miXor = new System.Windows.Forms.MenuItem();
            this.miSepD = new System.Windows.Forms.MenuItem();
            this.miCaseSensitive = new System.Windows.Forms.MenuItem();
            this.miStore = new System.Windows.Forms.MenuItem();
            this.miSepC = new System.Windows.Forms.MenuItem();
            this.miAddToken = new System.Windows.Forms.MenuItem();
            this.miRemoveToken = new System.Windows.Forms.MenuItem();
            this.miSep3 = new System.Windows.Forms.MenuItem();
            this.miMergeNodes = new System.Windows.Forms.MenuItem();
            this.miInjectTWorkflow = new System.Windows.Forms.MenuItem();
            this.miInjectPWorkflow = new System.Windows.Forms.MenuItem();
            this.miInjectWorkflow = new System.Windows.Forms.MenuItem();
            this.miSepH = new System.Windows.Forms.MenuItem();
            this.miConnectHere = new System.Windows.Forms.MenuItem();
            this.miWrapInBlock = new System.Windows.Forms.MenuItem();
            this.miSepF = new System.Windows.Forms.MenuItem();
            this.miSelectMembers = new System.Windows.Forms.MenuItem();
            this.miSelectComponent = new System.Windows.Forms.MenuItem();
            this.miSelectComponentThroughBlocks = new System.Windows.Forms.MenuItem();
            this.miSepI = new System.Windows.Forms.MenuItem();
            this.miBrowseContents = new System.Windows.Forms.MenuItem();
            this.miFollowReference = new System.Windows.Forms.MenuItem();
            this.menuItem2 = new System.Windows.Forms.MenuItem();
            this.miSubnet = new System.Windows.Forms.MenuItem();
            this.miFlatten = new System.Windows.Forms.MenuItem();
            this.miPort = new System.Windows.Forms.MenuItem();
            this.miDissolvePorts = new System.Windows.Forms.MenuItem();
            this.miSepG = new System.Windows.Forms.MenuItem();
            this.miPlacesToPins = new System.Windows.Forms.MenuItem();
            this.miSubnetsToTransitions = new System.Windows.Forms.MenuItem();
            this.miTransitionsToSubnets = new System.Windows.Forms.MenuItem();
            this.miSepB = new System.Windows.Forms.MenuItem();
            this.misTransform = new System.Windows.Forms.MenuItem();
            this.miXOR2AND = new System.Windows.Forms.MenuItem();
            this.miSyncProduct = new System.Windows.Forms.MenuItem();
            this.misSynthesis = new System.Windows.Forms.MenuItem();
            this.miLoop = new System.Windows.Forms.MenuItem();
            this.miPlaceLoop = new System.Windows.Forms.MenuItem();
            this.miExpandPlace = new System.Windows.Forms.MenuItem();
            this.miExpandTrans = new System.Windows.Forms.MenuItem();
            this.miDuplicateNode = new System.Windows.Forms.MenuItem();
            this.misReduction = new System.Windows.Forms.MenuItem();
            this.miWorkflowReduction = new System.Windows.Forms.MenuItem();
            this.miAllWorkflows = new System.Windows.Forms.MenuItem();
            this.misMurata = new System.Windows.Forms.MenuItem();
            this.miMurataReduce = new System.Windows.Forms.MenuItem();
            this.miMurataReduceFSP = new System.Windows.Forms.MenuItem();
            this.miMurataReduceFST = new System.Windows.Forms.MenuItem();
            this.miMurataReduceFPP = new System.Windows.Forms.MenuItem();
            this.miMurataReduceFPT = new System.Windows.Forms.MenuItem();
            this.miMurataReduceESP = new System.Windows.Forms.MenuItem();
            this.miMurataReduceEST = new System.Windows.Forms.MenuItem();
            this.misDeselEsparza = new System.Windows.Forms.MenuItem();
            this.miWellFormed = new System.Windows.Forms.MenuItem();
            this.miAbstraction = new System.Windows.Forms.MenuItem();
            this.misBerthelot = new System.Windows.Forms.MenuItem();
            this.miBerthelotReduce = new System.Windows.Forms.MenuItem();
            this.miBerthelotReduceIdentityTransition = new System.Windows.Forms.MenuItem();
            this.miBerthelotReduceIdenticalTransition = new System.Windows.Forms.MenuItem();
            this.misInterPat = new System.Windows.Forms.MenuItem();
            this.miSelInterPat = new System.Windows.Forms.MenuItem();
            this.miImplInterPat = new System.Windows.Forms.MenuItem();
            this.miSelImpls = new System.Windows.Forms.MenuItem();
            this.miSelImplEndpoints = new System.Windows.Forms.MenuItem();
            this.cPnmlCopyPaster = new BririBex.PNMLCopyPaster(this.components);
            this.cPnmlSaver = new BririBex.PNMLSaver(this.components);
            this.cPnmlOpener = new BririBex.PNMLOpener(this.components);
            this.cPnmlImporter = new YasForms.PNMLImporter(this.components);
            this.cPnmlExporter = new YasForms.PNMLNetExporter(this.components);
            this.cPnmlImageExporter = new YasForms.PNMLImageExporter(this.components);
            this.miSelectSubnettable = new System.Windows.Forms.MenuItem();
            this.SuspendLayout();
            // 
            // netMenu
            // 
            this.netMenu.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.net_properties,
            this.miPropertyGridNet,
            this.miSep1,
            this.miUpToSupernet,
            this.miSepZ,
            this.miPasteHere,
            this.miCenterHere,
            this.miCenterOnDiagram});
            this.netMenu.Popup += new System.EventHandler(this.netMenu_Popup);
            // 
            // net_properties
            // 
            this.net_properties.Index = 0;
            this.net_properties.Text = "properties ...";
            this.net_properties.Click += new System.EventHandler(this.x_properties_Click);
            // 
            // miPropertyGridNet
            // 
            this.miPropertyGridNet.Index = 1;
            this.miPropertyGridNet.Text = "property grid ...";
            this.miPropertyGridNet.Click += new System.EventHandler(this.miPropertyGridx_Click);
            // 
            // miSep1
            // 
            this.miSep1.Index = 2;
            this.miSep1.Text = "-";
            // 
            // miUpToSupernet
            // 
            this.miUpToSupernet.Index = 3;
            this.miUpToSupernet.Text = "up to containing net";
            this.miUpToSupernet.Click += new System.EventHandler(this.miUpToReference_Click);
            // 
            // miSepZ
            // 
            this.miSepZ.Index = 4;
            this.miSepZ.Text = "-";
            // 
            // miPasteHere
            // 
            this.miPasteHere.Index = 5;
            this.miPasteHere.Text = "paste here";
            this.miPasteHere.Click += new System.EventHandler(this.miPasteHere_Click);
            // 
            // miCenterHere
            // 
            this.miCenterHere.Index = 6;
            this.miCenterHere.Text = "center here";
            this.miCenterHere.Click += new System.EventHandler(this.miCenterHere_Click);
            // 
            // miCenterOnDiagram
            // 
            this.miCenterOnDiagram.Index = 7;
            this.miCenterOnDiagram.Text = "center on diagram";
            this.miCenterOnDiagram.Click += new System.EventHandler(this.miCenterOnDiagram_Click);
            // 
            // elemMenu
            // 
            this.elemMenu.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.miProperties,
            this.miPropertyGridElement,
            this.miSepL,
            this.miCopy,
            this.miCut,
            this.miDelete,
            this.miSepK,
            this.miAddPoint,
            this.miRemovePoint,
            this.miRemovePoints,
            this.miSep2,
            this.miInvertFlow,
            this.miSepA,
            this.miInflow,
            this.miBiflow,
            this.miOutflow,
            this.miInhibitor,
            this.miReset,
            this.miCreator,
            this.miReader,
            this.miUpdater,
            this.miDeleter,
            this.miSepE,
            this.miTimed,
            this.miXor,
            this.miSepD,
            this.miCaseSensitive,
            this.miStore,
            this.miSepC,
            this.miAddToken,
            this.miRemoveToken,
            this.miSep3,
            this.miMergeNodes,
            this.miInjectTWorkflow,
            this.miInjectPWorkflow,
            this.miInjectWorkflow,
            this.miSepH,
            this.miConnectHere,
            this.miWrapInBlock,
            this.miSepF,
            this.miSelectMembers,
            this.miSelectComponent,
            this.miSelectComponentThroughBlocks,
            this.miSelectSubnettable,
            this.miSepI,
            this.miBrowseContents,
            this.miFollowReference,
            this.menuItem2,
            this.miSubnet,
            this.miFlatten,
            this.miPort,
            this.miDissolvePorts,
            this.miSepG,
            this.miPlacesToPins,
            this.miSubnetsToTransitions,
            this.miTransitionsToSubnets,
            this.miSepB,
            this.misTransform,
            this.misSynthesis,
            this.misReduction,
            this.misInterPat});
            this.elemMenu.Popup += new System.EventHandler(this.elemMenu_Popup);
            // 
            // miProperties
            // 
            this.miProperties.Index = 0;
            this.miProperties.Text = "properties ...";
            this.miProperties.Click += new System.EventHandler(this.x_properties_Click);
            // 
            // miPropertyGridElement
            // 
            this.miPropertyGridElement.Index = 1;
            this.miPropertyGridElement.Text = "property grid ...";
            this.miPropertyGridElement.Click += new System.EventHandler(this.miPropertyGridx_Click);
            // 
            // miSepL
            // 
            this.miSepL.Index = 2;
            this.miSepL.Text = "-";
            // 
            // miCopy
            // 
            this.miCopy.Index = 3;
            this.miCopy.Text = "copy";
            // 
            // miCut
            // 
            this.miCut.Index = 4;
            this.miCut.Text = "cut";
            // 
            // miDelete
            // 
            this.miDelete.Index = 5;
            this.miDelete.Text = "delete";
            // 
            // miSepK
            // 
            this.miSepK.Index = 6;
            this.miSepK.Text = "-";
            // 
            // miAddPoint
            // 
            this.miAddPoint.Index = 7;
            this.miAddPoint.Text = "add point";
            // 
            // miRemovePoint
            // 
            this.miRemovePoint.Index = 8;
            this.miRemovePoint.Text = "delete point";
            // 
            // miRemovePoints
            // 
            this.miRemovePoints.Index = 9;
            this.miRemovePoints.Text = "delete points";
            // 
            // miSep2
            // 
            this.miSep2.Index = 10;
            this.miSep2.Text = "-";
            // 
            // miInvertFlow
            // 
            this.miInvertFlow.Index = 11;
            this.miInvertFlow.Text = "invert";
            // 
            // miSepA
            // 
            this.miSepA.Index = 12;
            this.miSepA.Text = "-";
            // 
            // miInflow
            // 
            this.miInflow.Index = 13;
            this.miInflow.RadioCheck = true;
            this.miInflow.Text = "inflow";
            // 
            // miBiflow
            // 
            this.miBiflow.Index = 14;
            this.miBiflow.RadioCheck = true;
            this.miBiflow.Text = "biflow";
            // 
            // miOutflow
            // 
            this.miOutflow.Index = 15;
            this.miOutflow.RadioCheck = true;
            this.miOutflow.Text = "outflow";
            // 
            // miInhibitor
            // 
            this.miInhibitor.Index = 16;
            this.miInhibitor.RadioCheck = true;
            this.miInhibitor.Text = "inhibitor";
            // 
            // miReset
            // 
            this.miReset.Index = 17;
            this.miReset.RadioCheck = true;
            this.miReset.Text = "reset";
            // 
            // miCreator
            // 
            this.miCreator.Index = 18;
            this.miCreator.Text = "creator";
            // 
            // miReader
            // 
            this.miReader.Index = 19;
            this.miReader.Text = "reader";
            // 
            // miUpdater
            // 
            this.miUpdater.Index = 20;
            this.miUpdater.Text = "updater";
            // 
            // miDeleter
            // 
            this.miDeleter.Index = 21;
            this.miDeleter.Text = "deleter";
            // 
            // miSepE
            // 
            this.miSepE.Index = 22;
            this.miSepE.Text = "-";
            // 
            // miTimed
            // 
            this.miTimed.Index = 23;
            this.miTimed.Text = "timed";
            // 
            // miXor
            // 
            this.miXor.Index = 24;
            this.miXor.Text = "choice (XOR)";
            // 
            // miSepD
            // 
            this.miSepD.Index = 25;
            this.miSepD.Text = "-";
            // 
            // miCaseSensitive
            // 
            this.miCaseSensitive.Index = 26;
            this.miCaseSensitive.Text = "case sensitive";
            // 
            // miStore
            // 
            this.miStore.Index = 27;
            this.miStore.Text = "store";
            // 
            // miSepC
            // 
            this.miSepC.Index = 28;
            this.miSepC.Text = "-";
            // 
            // miAddToken
            // 
            this.miAddToken.Index = 29;
            this.miAddToken.Text = "add a token";
            // 
            // miRemoveToken
            // 
            this.miRemoveToken.Index = 30;
            this.miRemoveToken.Text = "remove a token";
            // 
            // miSep3
            // 
            this.miSep3.Index = 31;
            this.miSep3.Text = "-";
            // 
            // miMergeNodes
            // 
            this.miMergeNodes.Index = 32;
            this.miMergeNodes.Text = "merge nodes";
            // 
            // miInjectTWorkflow
            // 
            this.miInjectTWorkflow.Index = 33;
            this.miInjectTWorkflow.Text = "inject t-workflow";
            // 
            // miInjectPWorkflow
            // 
            this.miInjectPWorkflow.Index = 34;
            this.miInjectPWorkflow.Text = "inject p-workflow";
            // 
            // miInjectWorkflow
            // 
            this.miInjectWorkflow.Index = 35;
            this.miInjectWorkflow.Text = "inject workflow";
            // 
            // miSepH
            // 
            this.miSepH.Index = 36;
            this.miSepH.Text = "-";
            // 
            // miConnectHere
            // 
            this.miConnectHere.Index = 37;
            this.miConnectHere.Text = "connect here";
            // 
            // miWrapInBlock
            // 
            this.miWrapInBlock.Index = 38;
            this.miWrapInBlock.Text = "surround with block";
            // 
            // miSepF
            // 
            this.miSepF.Index = 39;
            this.miSepF.Text = "-";
            // 
            // miSelectMembers
            // 
            this.miSelectMembers.Index = 40;
            this.miSelectMembers.Text = "select members";
            // 
            // miSelectComponent
            // 
            this.miSelectComponent.Index = 41;
            this.miSelectComponent.Text = "select component";
            // 
            // miSelectComponentThroughBlocks
            // 
            this.miSelectComponentThroughBlocks.Index = 42;
            this.miSelectComponentThroughBlocks.Text = "select x-block component";
            // 
            // miSepI
            // 
            this.miSepI.Index = 44;
            this.miSepI.Text = "-";
            // 
            // miBrowseContents
            // 
            this.miBrowseContents.Index = 45;
            this.miBrowseContents.Text = "browse contents";
            this.miBrowseContents.Click += new System.EventHandler(this.miBrowseContents_Click);
            // 
            // miFollowReference
            // 
            this.miFollowReference.Index = 46;
            this.miFollowReference.Text = "follow reference";
            this.miFollowReference.Click += new System.EventHandler(this.miFollowReference_Click);
            // 
            // menuItem2
            // 
            this.menuItem2.Index = 47;
            this.menuItem2.Text = "-";
            // 
            // miSubnet
            // 
            this.miSubnet.Index = 48;
            this.miSubnet.Text = "create subnet";
            // 
            // miFlatten
            // 
            this.miFlatten.Index = 49;
            this.miFlatten.Text = "flatten subnets";
            // 
            // miPort
            // 
            this.miPort.Index = 50;
            this.miPort.Text = "create interface";
            // 
            // miDissolvePorts
            // 
            this.miDissolvePorts.Index = 51;
            this.miDissolvePorts.Text = "flatten interfaces";
            // 
            // miSepG
            // 
            this.miSepG.Index = 52;
            this.miSepG.Text = "-";
            // 
            // miPlacesToPins
            // 
            this.miPlacesToPins.Index = 53;
            this.miPlacesToPins.Text = "places -> pins";
            // 
            // miSubnetsToTransitions
            // 
            this.miSubnetsToTransitions.Index = 54;
            this.miSubnetsToTransitions.Text = "subnets -> transitions";
            // 
            // miTransitionsToSubnets
            // 
            this.miTransitionsToSubnets.Index = 55;
            this.miTransitionsToSubnets.Text = "transitions -> subnets";
            // 
            // miSepB
            // 
            this.miSepB.Index = 56;
            this.miSepB.Text = "-";
            // 
            // misTransform
            // 
            this.misTransform.Index = 57;
            this.misTransform.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.miXOR2AND,
            this.miSyncProduct});
            this.misTransform.Text = "transform";
            // 
            // miXOR2AND
            // 
            this.miXOR2AND.Index = 0;
            this.miXOR2AND.Text = "unfold XOR";
            // 
            // miSyncProduct
            // 
            this.miSyncProduct.Index = 1;
            this.miSyncProduct.Text = "synchronous product";
            // 
            // misSynthesis
            // 
            this.misSynthesis.Index = 58;
            this.misSynthesis.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.miLoop,
            this.miPlaceLoop,
            this.miExpandPlace,
            this.miExpandTrans,
            this.miDuplicateNode});
            this.misSynthesis.Text = "synthesize";
            // 
            // miLoop
            // 
            this.miLoop.Index = 0;
            this.miLoop.Text = "add transition loop";
            // 
            // miPlaceLoop
            // 
            this.miPlaceLoop.Index = 1;
            this.miPlaceLoop.Text = "add place loop";
            // 
            // miExpandPlace
            // 
            this.miExpandPlace.Index = 2;
            this.miExpandPlace.Text = "expand place series";
            // 
            // miExpandTrans
            // 
            this.miExpandTrans.Index = 3;
            this.miExpandTrans.Text = "expand transition series";
            // 
            // miDuplicateNode
            // 
            this.miDuplicateNode.Index = 4;
            this.miDuplicateNode.Text = "duplicate node";
            // 
            // misReduction
            // 
            this.misReduction.Index = 59;
            this.misReduction.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.miWorkflowReduction,
            this.miAllWorkflows,
            this.misMurata,
            this.misDeselEsparza,
            this.misBerthelot});
            this.misReduction.Text = "reduce";
            // 
            // miWorkflowReduction
            // 
            this.miWorkflowReduction.Index = 0;
            this.miWorkflowReduction.Text = "workflows to places";
            // 
            // miAllWorkflows
            // 
            this.miAllWorkflows.Index = 1;
            this.miAllWorkflows.Text = "all sound workflows";
            // 
            // misMurata
            // 
            this.misMurata.Index = 2;
            this.misMurata.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.miMurataReduce,
            this.miMurataReduceFSP,
            this.miMurataReduceFST,
            this.miMurataReduceFPP,
            this.miMurataReduceFPT,
            this.miMurataReduceESP,
            this.miMurataReduceEST});
            this.misMurata.Text = "Murata";
            // 
            // miMurataReduce
            // 
            this.miMurataReduce.Index = 0;
            this.miMurataReduce.Text = "all rules";
            // 
            // miMurataReduceFSP
            // 
            this.miMurataReduceFSP.Index = 1;
            this.miMurataReduceFSP.Text = "fusion of series places";
            // 
            // miMurataReduceFST
            // 
            this.miMurataReduceFST.Index = 2;
            this.miMurataReduceFST.Text = "fusion of series transitions";
            // 
            // miMurataReduceFPP
            // 
            this.miMurataReduceFPP.Index = 3;
            this.miMurataReduceFPP.Text = "fusion of parallel places";
            // 
            // miMurataReduceFPT
            // 
            this.miMurataReduceFPT.Index = 4;
            this.miMurataReduceFPT.Text = "fusion of parallel transitions";
            // 
            // miMurataReduceESP
            // 
            this.miMurataReduceESP.Index = 5;
            this.miMurataReduceESP.Text = "elimination of self-loop places";
            // 
            // miMurataReduceEST
            // 
            this.miMurataReduceEST.Index = 6;
            this.miMurataReduceEST.Text = "elimination of self-loop transitions";
            // 
            // misDeselEsparza
            // 
            this.misDeselEsparza.Index = 3;
            this.misDeselEsparza.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.miWellFormed,
            this.miAbstraction});
            this.misDeselEsparza.Text = "Desel and Esparza";
            // 
            // miWellFormed
            // 
            this.miWellFormed.Index = 0;
            this.miWellFormed.Text = "well-formed free-choice fragments to transitions (Desel/Esparza)";
            // 
            // miAbstraction
            // 
            this.miAbstraction.Index = 1;
            this.miAbstraction.Text = "transition chains to transitions (Desel/Esparza abstraction)";
            // 
            // misBerthelot
            // 
            this.misBerthelot.Index = 4;
            this.misBerthelot.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.miBerthelotReduce,
            this.miBerthelotReduceIdentityTransition,
            this.miBerthelotReduceIdenticalTransition});
            this.misBerthelot.Text = "Berthelot";
            // 
            // miBerthelotReduce
            // 
            this.miBerthelotReduce.Index = 0;
            this.miBerthelotReduce.Text = "all rules";
            // 
            // miBerthelotReduceIdentityTransition
            // 
            this.miBerthelotReduceIdentityTransition.Index = 1;
            this.miBerthelotReduceIdentityTransition.Text = "identity transitions";
            // 
            // miBerthelotReduceIdenticalTransition
            // 
            this.miBerthelotReduceIdenticalTransition.Index = 2;
            this.miBerthelotReduceIdenticalTransition.Text = "identical transitions";
            // 
            // misInterPat
            // 
            this.misInterPat.Index = 60;
            this.misInterPat.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.miSelInterPat,
            this.miImplInterPat,
            this.miSelImpls,
            this.miSelImplEndpoints});
            this.misInterPat.Text = "interaction patterns";
            // 
            // miSelInterPat
            // 
            this.miSelInterPat.Index = 0;
            this.miSelInterPat.Text = "select specs blocks and interface places";
            // 
            // miImplInterPat
            // 
            this.miImplInterPat.Index = 1;
            this.miImplInterPat.Text = "specs -> implementations";
            // 
            // miSelImpls
            // 
            this.miSelImpls.Index = 2;
            this.miSelImpls.Text = "select implementations";
            // 
            // miSelImplEndpoints
            // 
            this.miSelImplEndpoints.Index = 3;
            this.miSelImplEndpoints.Text = "select implelemtation endpoints";
            // 
            // cPnmlCopyPaster
            // 
            this.cPnmlCopyPaster.Scale = 1F;
            // 
            // cPnmlSaver
            // 
            this.cPnmlSaver.AlwaysAskFilename = true;
            // 
            // cPnmlExporter
            // 
            this.cPnmlExporter.Title = "";
            // 
            // cPnmlImageExporter
            // 
            this.cPnmlImageExporter.Scale = 1F;
            this.cPnmlImageExporter.Title = "Export current view as image ...";
            // 
            // miSelectSubnettable
            // 
            this.miSelectSubnettable.Index = 43;
            this.miSelectSubnettable.Text = "adjust to subnet wrappable";
            // 
            // DiagramEditor
            // 
            this.AllowDrop = true;
            this.AutoScroll = true;
            this.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.Name = "DiagramEditor";
            this.Size = new System.Drawing.Size(446, 286);
            this.Load += new System.EventHandler(this.DiagramEditor_Load);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.ContextMenu netMenu;
        private System.Windows.Forms.MenuItem net_properties;
        private System.Windows.Forms.MenuItem miSepZ;
        private System.Windows.Forms.MenuItem miPasteHere;
        private System.Windows.Forms.ContextMenu elemMenu;
        private System.Windows.Forms.MenuItem miProperties;
        private System.Windows.Forms.MenuItem miDelete;
        private System.Windows.Forms.MenuItem miAddPoint;
        private System.Windows.Forms.MenuItem miInflow;
        private System.Windows.Forms.MenuItem miBiflow;
        private System.Windows.Forms.MenuItem miOutflow;
        private System.Windows.Forms.MenuItem miInhibitor;
        private System.Windows.Forms.MenuItem miReset;
        private System.Windows.Forms.MenuItem miCreator;
        private System.Windows.Forms.MenuItem miReader;
        private System.Windows.Forms.MenuItem miUpdater;
        private System.Windows.Forms.MenuItem miDeleter;
        private System.Windows.Forms.MenuItem miBrowseContents;
        private System.Windows.Forms.MenuItem miConnectHere;
        private System.Windows.Forms.MenuItem miFlatten;
        private System.Windows.Forms.MenuItem miTimed;
        private System.Windows.Forms.MenuItem miXor;
        private System.Windows.Forms.MenuItem miSubnet;
        private System.Windows.Forms.MenuItem miPort;
        private System.Windows.Forms.MenuItem miCaseSensitive;
        private System.Windows.Forms.MenuItem miStore;
        private System.Windows.Forms.MenuItem miAddToken;
        private System.Windows.Forms.MenuItem miRemoveToken;
        private System.Windows.Forms.MenuItem miXOR2AND;
        private System.Windows.Forms.MenuItem miAbstraction;
        private System.Windows.Forms.MenuItem miCenterOnDiagram;
        private System.Windows.Forms.MenuItem miFollowReference;
        private System.Windows.Forms.MenuItem miUpToSupernet;
        private System.Windows.Forms.MenuItem miSep1;
        private System.Windows.Forms.MenuItem miSepL;
        private System.Windows.Forms.MenuItem miSepK;
        private System.Windows.Forms.MenuItem miSepI;
        private System.Windows.Forms.MenuItem miSepH;
        private System.Windows.Forms.MenuItem miSepG;
        private System.Windows.Forms.MenuItem miSepF;
        private System.Windows.Forms.MenuItem miSepE;
        private System.Windows.Forms.MenuItem miSepD;
        private System.Windows.Forms.MenuItem miSepC;
        private System.Windows.Forms.MenuItem miSepB;
        private System.Windows.Forms.MenuItem misTransform;
        private System.Windows.Forms.MenuItem miLoop;
        private System.Windows.Forms.MenuItem miWellFormed;
        private System.Windows.Forms.MenuItem misSynthesis;
        private System.Windows.Forms.MenuItem misReduction;
        private System.Windows.Forms.MenuItem miWorkflowReduction;
        private System.Windows.Forms.MenuItem miSepA;
        private System.Windows.Forms.MenuItem miInvertFlow;
        private System.Windows.Forms.MenuItem miAllWorkflows;
        private System.Windows.Forms.MenuItem misMurata;
        private System.Windows.Forms.MenuItem miMurataReduceFSP;
        private System.Windows.Forms.MenuItem miMurataReduceFST;
        private System.Windows.Forms.MenuItem miMurataReduceFPP;
        private System.Windows.Forms.MenuItem miMurataReduceFPT;
        private System.Windows.Forms.MenuItem miMurataReduceESP;
        private System.Windows.Forms.MenuItem miMurataReduceEST;
        private System.Windows.Forms.MenuItem miBerthelotReduceIdentityTransition;
        private System.Windows.Forms.MenuItem miBerthelotReduceIdenticalTransition;
        private System.Windows.Forms.MenuItem miMurataReduce;
        private System.Windows.Forms.MenuItem misBerthelot;
        private System.Windows.Forms.MenuItem miBerthelotReduce;
        private BririBex.PNMLCopyPaster cPnmlCopyPaster;
        private System.Windows.Forms.MenuItem miCenterHere;
        private System.Windows.Forms.MenuItem miSubnetsToTransitions;
        private System.Windows.Forms.MenuItem miTransitionsToSubnets;
        private System.Windows.Forms.MenuItem misDeselEsparza;
        private System.Windows.Forms.MenuItem miCopy;
        private System.Windows.Forms.MenuItem miCut;
        private System.Windows.Forms.MenuItem miExpandPlace;
        private System.Windows.Forms.MenuItem miPlaceLoop;
        private System.Windows.Forms.MenuItem miExpandTrans;
        private System.Windows.Forms.MenuItem miDuplicateNode;
        private System.Windows.Forms.MenuItem miPropertyGridNet;
        private System.Windows.Forms.MenuItem miPropertyGridElement;
        private BririBex.PNMLSaver cPnmlSaver;
        private BririBex.PNMLOpener cPnmlOpener;
        private YasForms.PNMLImporter cPnmlImporter;
        private YasForms.PNMLNetExporter cPnmlExporter;
        private YasForms.PNMLImageExporter cPnmlImageExporter;
        private System.Windows.Forms.MenuItem miRemovePoint;
        private System.Windows.Forms.MenuItem miRemovePoints;
        private System.Windows.Forms.MenuItem miSep2;
        private System.Windows.Forms.MenuItem miDissolvePorts;
        private System.Windows.Forms.MenuItem miPlacesToPins;
        private System.Windows.Forms.MenuItem miSelectMembers;
        private System.Windows.Forms.MenuItem miSep3;
        private System.Windows.Forms.MenuItem miImplInterPat;
        private System.Windows.Forms.MenuItem misInterPat;
        private System.Windows.Forms.MenuItem miSelInterPat;
        private System.Windows.Forms.MenuItem miWrapInBlock;
        private System.Windows.Forms.MenuItem miSelectComponent;
        private System.Windows.Forms.MenuItem menuItem2;
        private System.Windows.Forms.MenuItem miMergeNodes;
        private System.Windows.Forms.MenuItem miSelectComponentThroughBlocks;
        private System.Windows.Forms.MenuItem miSelImpls;
        private System.Windows.Forms.MenuItem miSelImplEndpoints;
        private System.Windows.Forms.MenuItem miInjectTWorkflow;
        private System.Windows.Forms.MenuItem miInjectPWorkflow;
        private System.Windows.Forms.MenuItem miInjectWorkflow;
        private System.Windows.Forms.MenuItem miSelectSubnettable;
        private System.Windows.Forms.MenuItem miSyncProduct;




    }
}
