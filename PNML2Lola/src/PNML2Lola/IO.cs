/*
 * Converts Petri nets between the plain-text LoLA net format and a PNMLDocument. Import flattens
 * the text to one line and walks it statement by statement, keeping one running index of the last
 * ';' handled. It reads places first, then an optional marking, then any number of transition
 * blocks, each creating a transition and its consume and produce arcs to places looked up by id.
 * Places are laid out in a vertical column and transitions in a horizontal row. Export walks the
 * net's places and transitions, writes the same statement layout back out, then closes the writer.
 */
#region using directives

using System;
using PNML;
using System.Drawing;
using System.IO;

#endregion using directives

namespace PNML2Lola
{
    public static class IO
    {
        /// <summary>
        /// The reader is read to its end and closed before parsing, so it cannot be read again
        /// afterwards.
        /// </summary>
        public static PNMLDocument ImportLola(TextReader rdr)
        {
            String s=rdr.ReadToEnd();
            rdr.Close();
            return ImportLola(s);
        }

        /// <summary>
        /// Names in MARKING, CONSUME and PRODUCE must match ids of places already created, because
        /// each is fetched with NetElementByID and cast to PNMLPlace.
        /// </summary>
        public static PNMLDocument ImportLola(String lolaString)
        {
// Lola formatted string...
//
//PLACE p0;
//MARKING p0:1;
//TRANSITION t
//CONSUME p0:1;
//PRODUCE p0:1;
            
            int base_width=20;
            int space_width=10;
            int base_height=32;
            int space_height=10;

            PNMLDocument d=new PNMLDocument( );
           
            // Newlines, whichever the file's line endings, become spaces so statements are found by
            // ';' alone and keywords by the first space after them.
            lolaString=lolaString.Replace("\r\n"," ").Replace('\r',' ').Replace('\n',' ');
            int index2 = 0;

            // The text needs at least five characters, since Substring throws
            // ArgumentOutOfRangeException on shorter input.
            String s=lolaString.Substring(0,5);
            // Places are 20x20 and start at (20, 96); transitions are 32x32 and start at (60, 32).
            Size sz_place=new Size(base_width,base_width);
            Size sz_transition=new Size(base_height,base_height);
            Point p_place=new Point(base_width,base_height*3);
            Point p_transition=new Point(base_width*3,base_height);

            int index=0;
            
            if (s.ToUpper()=="PLACE")
            {
                index=lolaString.IndexOf(";");
                // Skips "PLACE" plus one separator and stops at the first ';', so "PLACE p0, p1;"
                // gives "p0, p1"; names are trimmed below.
                s=lolaString.Substring(6,index-6);
                

                String[] places=s.Split(",".ToCharArray());
                foreach(String place in places)
                {
                    new PNMLPlace(false, false, p_place, sz_place, d, place.Trim());

                    // Each place goes 30 lower than the last, so the second sits at (20, 126).
                    p_place.Y += (space_width+base_width);
                }

                if (lolaString.IndexOf(";",index+1)>0)
                {
                    s=lolaString.Substring(index+1,lolaString.IndexOf(";",index+1)-(index+1)).Trim();
                    // The statement needs a space after its keyword; otherwise IndexOf returns -1
                    // and Substring throws.
                    String lolaProp=s.Substring(0,s.IndexOf(" "));

                    if (lolaProp.ToUpper()=="MARKING")
                    {
                        // The index moves past this statement only when it is MARKING; otherwise
                        // the statement stays unread and is parsed below as the first transition
                        // block.
                        index=lolaString.IndexOf(";",index+1);
                        // Drops the seven-letter keyword MARKING.
                        s=s.Substring(7).Trim();
                        String[] markings=s.Split(",".ToCharArray());
                        foreach(String marking in markings)
                        {
                            String[] @token =marking.Split(":".ToCharArray());
                            // "p0:3" adds three token objects to p0; a count of zero or less adds
                            // none.
                            int nos=int.Parse(@token[1].Trim());
                            for (int i=1;i<=nos;i++)
                            {
                                ((PNMLPlace)d.NetElementByID(@token[0].Trim())).Marking.Add(new PNMLTokenContent());
                            }
                        }
                    }
                }
            }

            String lolaTextLine="";
            String state="";

            // Splits the next statement into its keyword, kept in state, and the text after it.
            if (lolaString.IndexOf(";",index+1)>0)
            {
                lolaTextLine= lolaString.Substring(index+1,lolaString.IndexOf(";",index+1)-(index+1)).Trim();
                index=lolaString.IndexOf(";",index+1);

                state=  lolaTextLine.Substring(0,lolaTextLine.IndexOf(" "));
                lolaTextLine= lolaTextLine.Substring(lolaTextLine.IndexOf(" ")).Trim();
            }
            else
            {
                // no more text, just a very basic token net
                state = "";
            }

            // TRANSITION has no ';' of its own, so "TRANSITION t CONSUME p0:1" arrives as one
            // statement. The word after the keyword is the name, and the rest is the CONSUME list.
            while (state.ToUpper()=="TRANSITION")
            {
                // For this step, state holds the transition's name rather than a keyword.
                state= lolaTextLine.Substring(0,lolaTextLine.IndexOf(" ")).Trim();
                // The space left behind lets an empty CONSUME list end the statement.
                lolaTextLine= lolaTextLine.Substring(lolaTextLine.IndexOf(" ")).Trim() + " ";
                index2++;
                PNMLTransition pnmlTrans=new PNMLTransition(false,p_transition,sz_transition,d,state);
                pnmlTrans.IsTimed=false;
                // increment x-position
                p_transition.X += (space_height+base_height);

                // next state
                state = lolaTextLine.Substring(0,lolaTextLine.IndexOf(" ")).Trim();
                //get rid of directive
                lolaTextLine =lolaTextLine.Substring(lolaTextLine.IndexOf(" ")).Trim();

                //consume tokens from...
                if (state.ToUpper()=="CONSUME")
                {
                    // Each entry is "place:count". RemoveEmptyEntries makes an empty list yield no
                    // entries, so no arcs are made.
                    String[] places=lolaTextLine.Split(",".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
                    foreach(String place in places)
                    {
                        String @s1= place.Split(":".ToCharArray())[1].Trim();
                        PNMLPlace pnmlPlace=(PNMLPlace)d.NetElementByID(place.Split(":".ToCharArray())[0].Trim());
                        // Connecting place to transition gives the input arc whose consumed count
                        // is set.
                        PNMLTransPlaceArc pnmlRef=PNMLModifiers.PNMLConnectHereWithType.Connect(pnmlPlace,pnmlTrans).Arcs.One;
                        pnmlRef.SetNrTokensConsumed(int.Parse(@s1));
                    }
                    //there could be more text
                    lolaTextLine = lolaString.Substring(index+1,lolaString.IndexOf(";",index+1)-(index+1)).Trim() + " ";
                    index=lolaString.IndexOf(";",index+1);
                    // next state
                    state = lolaTextLine.Substring(0,lolaTextLine.IndexOf(" "));
                    //get rid of directive
                    lolaTextLine =lolaTextLine.Substring(lolaTextLine.IndexOf(" ")).Trim();
                }

                //produce tokens from...
                if (state.ToUpper()=="PRODUCE")
                {
                    String[] places=lolaTextLine.Split(",".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
                    foreach(String place in places)
                    {
                        String @s1= place.Split(":".ToCharArray())[1].Trim();
                        PNMLPlace pnmlPlace=(PNMLPlace)d.NetElementByID(place.Split(":".ToCharArray())[0].Trim());
                        // The reverse direction, transition to place, gives the output arc whose
                        // produced count is set.
                        PNMLTransPlaceArc pnmlRef=PNMLModifiers.PNMLConnectHereWithType.Connect(pnmlTrans,pnmlPlace).Arcs.One;
                        pnmlRef.SetNrTokensProduced(int.Parse(@s1));
                    }
                }
            // see if there's text left
                if (index!=lolaString.Trim().Length-1)  
                {
                    //there could be more text
                    lolaTextLine = lolaString.Substring(index+1,lolaString.IndexOf(";",index+1)-(index+1)).Trim();
                    index=lolaString.IndexOf(";",index+1);
                    // next state
                    state = lolaTextLine.Substring(0,lolaTextLine.IndexOf(" "));
                    //get rid of directive
                    lolaTextLine =lolaTextLine.Substring(lolaTextLine.IndexOf(" ")).Trim();
                }
                else
                {
                    // Reached when the last ';' read is the final character of the trimmed text,
                    // which ends the loop.
                    state = "";
                }
            }
            return d;
        }

        /// <summary>
        /// Writes the format ImportLola reads. A place p0 with one token and a transition t that
        /// consumes and produces one token there gives the lines "PLACE p0;", "MARKING p0: 1;",
        /// "TRANSITION t", "CONSUME  p0: 1;" and "PRODUCE  p0: 1;".
        /// </summary>
        public static void ExportToLola(PNMLDocument  doc, TextWriter writer)
        {
            String s ="";
            String Places="";
            String Marking="";
            foreach (PNMLPlace p in ((PNMLNet)doc).place)
            {
                Places=Places + ", " + p.Id;
                // The marking count is the number of token objects in the place.
                if (p.Marking.Count > 0) Marking=Marking + ", " + p.Id + ": " + p.Marking.Count;
            }
            // With no places, ", " makes Substring(2) empty, so the output is "PLACE ;".
            if (Places.Length==0) Places=", ";
            if (Marking.Length==0) Marking=", ";

            s += "PLACE " + Places.Substring(2) + ";" + Environment.NewLine;
            // MARKING is written only when some place holds tokens.
            if (Marking.Length>2) s += "MARKING " + Marking.Substring(2) + ";" + Environment.NewLine;



            foreach (PNMLTransition t in ((PNMLNet)doc).trans)
            {
                // No ';' follows the name, so the importer reads the name and the CONSUME list as
                // one statement.
                string s1= "TRANSITION " + t.Id + Environment.NewLine;
                String s2= "";
                String s3= "";
                foreach(PNMLTransPlaceArc conn in t.ConnectingArcs)
                {
                    if (conn.FullType=="inflow") s2 = s2 + ", " + conn.placeNode.Id + ": " + conn.NrTokensConsumed;
                    else if (conn.FullType=="outflow") s3 = s3 + ", " + conn.placeNode.Id + ": " + conn.NrTokensProduced;
                    else if (conn.FullType=="biflow") 
                    {
                        // A biflow arc goes into both lists, with its consumed and produced
                        // counts.
                        s2 = s2 + ", " + conn.placeNode.Id + ": " + conn.NrTokensConsumed;
                        s3 = s3 + ", " + conn.placeNode.Id + ": " + conn.NrTokensProduced;
                    }
                }
                // An empty list gives "CONSUME ;". A filled one keeps one leading space after
                // Substring(1), which the importer trims.
                if (s2=="") s2=",";
                s1 += "CONSUME " + s2.Substring(1) + ";" + Environment.NewLine;
                if (s3=="") s3=",";
                s1 += "PRODUCE " + s3.Substring(1) + ";" + Environment.NewLine;
                s += s1;

            }

            // The whole text is built in memory, written once, and then the writer is closed.
            writer.Write(s);
            writer.Close();

        }

            
    }
}
