/*
 * Maps integer help command codes from the UI to a heading title and a longer description for the
 * help forms, each through its own switch over the codes 0 to 18. Codes outside that range fall
 * back to the generic texts "Help" and "Help text goes here.". Descriptions can insert a branding
 * string, and code 4 reports the name of the database that is currently open.
 */
using System;
using System.Text;

namespace WorkloadModeller
{
    /// <summary>
    /// Created to provide constants for the number of headings, for access within each help form.
    /// </summary>
    public class ClassUiHelpText
    {
        /// <summary>
        /// Holds no state. Both methods depend only on their arguments, apart from code 4, which
        /// reads the shared database object.
        /// </summary>
        public ClassUiHelpText()
        {
        }

        /// <summary>
        /// Returns the heading for a code. The switch cases are not in numeric order (14 follows 10
        /// and 16 follows 18), but each code from 0 to 18 has its own label.
        /// </summary>
        public string GetHelpText(int uiCommand)
        {
            switch (uiCommand)
            {
                case 0:
                    return "Help Menu";
                case 1:
                    return "Parameter Lookups";
                case 2:
                    return "Event Lookups";
                case 3:
                    return "Database";
                case 4:
                    return "Current Configuration";
                case 5:
                    return "All parameters";
                case 6:
                    return "Pathfinding Parameters";
                case 7:
                    return "Response Time Distributions";
                case 8:
                    return "Mean Speed Distributions";
                case 9:
                    return "Prioritisations";
                case 10:
                    return "Equipment Lookup";
                case 14:
                    return "Evacuation Lookup";
                case 11:
                    return "Message for the Public";
                case 12:
                    return "Standard Resource Deployments";
                case 13:
                    return "Deployment Profiles";
                case 15:
                    return "Paramatained Simulation";
                case 17:
                    return "User guide";
                case 18:
                    return "Data versions";
                case 16:
                    return "Knowledge Base";
                default:
                    return "Help";
            }

        }

        /// <summary>
        /// Returns the description for a code. branding defaults to empty and is joined as given
        /// into the texts for codes 1 to 3, so an empty value leaves only the surrounding words.
        /// </summary>
        public string GetHelpDescription(int uiCommand, string branding = "")
        {
            switch (uiCommand)
            {
                case 0:
                    return "Choose an item from the Help toolstrip menu.";

                case 1:
                    return "Lookup forms for " + branding + " database.";

                case 2:
                    return "View all records of available " + branding + " database.";

                case 3:
                    System.Text.StringBuilder dbdesc = new System.Text.StringBuilder("Tools for connecting to ");

                    // The case-insensitive regex matches "event" anywhere in branding, including
                    // inside a longer word. For example, "Event data" picks the article "the", and
                    // a branding without that word picks "a".
                    if (System.Text.RegularExpressions.Regex.IsMatch(branding, "event", System.Text.RegularExpressions.RegexOptions.IgnoreCase))
                        //Given branding involves event, known to be: 'Event data' || 'Event Modeller' (which classifies as 'event data')
                        dbdesc.Append("the");
                    else
                        dbdesc.Append("a");

                    //Add a word differentiator if classifies as event data, but general book end text
                    dbdesc.Append(branding);
                    dbdesc.Append(" database.");

                    return dbdesc.ToString();

                
                // Read live from the shared database object on each call, and empty when no
                // database object exists.
                case 4:// Name of Current database
                    if(ModellerUtilities.Database==null)
                    {
                        return string.Empty;
                    }
                    return ModellerUtilities.Database.DatabaseName;

                case 5:
                    return "View all parameter values in all lookup tables concurrently to check for inconsistencies, and make bulk changes.";

                case 6:
                    return "Set the speeds and coverage categories that control how pathfinding via road network constraints is performed, for the resources of different incidents types e.g. different speeds for ambulance within 'road-fair' category of network";

                case 7:
                    return "Set the ratios used to control how a resource may run lights and sirens along a given resource route, as an absolute number or weighted percentage compared with road speeds. Probability distributions may be applied to the response time ratios, to reflect situational factors (such as, incident status, type, priority, or time of day).";

                case 8:
                    return "Controls the probability of a given incident priority for a given incident type.";

                case 9:
                    return "Categorises event/incident types into a selection of incident priorities (such as for the [Call Chain] Script Assignment 'Action-1' control flow).";
                case 10:
                    return "Lookup table that assigns each action time (seconds) to resources required for a given incident category type and priority.";
                case 11:
                    return "Allows you to set a message to display on the scenario home page.";
                case 12:
                    return "Define the minimum resources required for each type of incident.";
                case 13:
                    return "Provide a specification of the resources required to deal with a reported incident - each event/incident type supports a collection of profiles, and each profile has a resource specification.";
                case 14:
                    return "Lookup table that assigns the count of incidents that may be present for a given category type and priority.";
                case 15:
                    return "Produce a delivery rate profile describing the capability for resources to deliver incidents within a geographic polygon. Alternatively, produce a utilisation rate profile describing the types of actions resources are required to perform on those occasions that they deliver incidents - and what modelling parameters apply for each of those actions. For incident types classified as event (sporting event, contra-flow, planned closure etc.) any instances of the event are able to be parameterised simultaneosly by setting those parameters on the event overview (configuration) form.";
                case 17:
                    return "Produce a customisable test/training PDF manual containing an overview of operating the tool, demonstrating facilities, describing assumptions, and reference materials.";
                case 18:
                    return "Examine a report on what schema/data versions are checked in the event workload modeller database.";
                case 16:
                    return "Knowledge Base";

                default:
                    return "Help text goes here.";
            }
        }                   
    }
}
