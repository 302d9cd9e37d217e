/*
 * Declares a role-picking contract for a net, with one callback receiving a transition, case and
 * role, and another supplying a role's tasks.
 */
using PNML;
using PNML.Collections;

namespace BririBex
{
    public delegate void Consumer (PNMLTransition trans, PNMLCase tokenCase, PNMLRole role);
    public delegate IPNMLsCountableRO<PNMLTask> TasksProvider (PNMLRole role);

	public interface IPNMLRolePicker
	{
        void StartPickingRolesFor (IPNMLNet net, Consumer consumer, TasksProvider prov);
    }
}
