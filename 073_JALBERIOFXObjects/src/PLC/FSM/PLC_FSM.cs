/*
 * Turns a finite-state machine, given as states, prioritized links with boolean conditions and
 * free user code, into the text of a PLC instruction listing. PLC_FSM receives its states, links
 * and general code through its internal setters, and GetSourceFile then walks them in a fixed
 * order. It writes the idle state's user code, then the state reached from idle, then every
 * remaining state, each as an output block followed by a _TEST block of conditional jumps.
 * FSMLink.BuildLinkCode rewrites each condition by pushing negated groups inward and merging
 * operator-plus-NOT pairs, then emits LOAD and operator lines, with ANDB or ORB for parenthesised
 * groups. FSMLinkElements keys each element "L" plus its position, and the rewrite indexes its
 * lists by parsing those keys, so keys must stay in step with positions.
 */
using System;
using System.Collections.Generic;
using System.Text;
using JALBERIO.Common;
using JALBERIO.Common.Objects;
using System.Drawing;
using JALBERIO.Common.Drawing;
using JALBERIO.FX.Objects.Items;
using JALBERIO.Common.Items;
using JALBERIO.Utilities.Converters;
using JALBERIO.Utilities.Collections.Generics;
using System.Collections;

namespace JALBERIO.FX.Objects.PLC.FSM
{
	#region FSM
	[Serializable]
	public class PLC_FSM : PLCObject, IFsmPlcObject
	{
		/// <summary>
		/// Key that GetSourceFile looks up in moFSMStates to find the idle state, so the state list
		/// must contain a state with this key.
		/// </summary>
		private const string IDLE_STATE_KEY = "I0";

		#region local variables

		/// <summary>
		/// States in list order; after the state reached from idle, GetSourceFile emits the others
		/// in this order and casts each one to FSMState.
		/// </summary>
		private FSMStates moFSMStates;
		/// <summary>
		/// Links from every state. GetSourceFile finds the outgoing links of a state by scanning
		/// this whole list for the origin and priority, not by indexing.
		/// </summary>
		private List<IFSMLink> moFSMLinks;
		/// <summary>
		/// Free code appended after all state blocks and before END START; null is allowed and adds
		/// nothing.
		/// </summary>
		private FSMUserCode moGeneralCode;
		private Boolean m_optimized;

		#endregion

		#region constructors
		
		/// <summary>
		/// States, links and general code stay null here. SetFSMStates and SetFSMLinks must run
		/// before GetSourceFile, which dereferences both.
		/// </summary>
		public PLC_FSM(String name, String description, Icon icon, String SwID, String Category,
									 IFwDimension FwDimension, Int16 FwID , Boolean optimized)
			: base(ePLCType.PLC_FSM, name, description, icon, SwID, Category, FwDimension, FwID)
		{
			m_optimized = optimized;

		}

		#endregion

		#region methods
		internal void SetOptimized(Boolean p)
		{
			m_optimized = p;
		}
		/// <summary>
		/// Keeps the list by reference, so later changes to it show up in States and in the
		/// generated code.
		/// </summary>
		internal void SetFSMStates(FSMStates FSMStates)
		{
			moFSMStates = FSMStates;
		}

		/// <summary>
		/// Kept by reference like the states; links added to the list later are included in
		/// GetSourceFile.
		/// </summary>
		internal void SetFSMLinks(List<IFSMLink> FSMLinks)
		{
			moFSMLinks = FSMLinks;
		}

		internal void SetGeneralCode(FSMUserCode generalCode)
		{
			moGeneralCode = generalCode;
		}
		
		/// <summary>
		/// Writes each general-code line tab-indented with its first two characters removed. Lines
		/// of zero or one character are skipped, and a two-character line becomes an empty indented
		/// line. For example, "  LOAD X" is written as a tab followed by "LOAD X".
		/// </summary>
		private String pBuildGeneralCode()
		{
			StringBuilder lstrBDR = new StringBuilder();
			String lstrReturn;

			if(moGeneralCode != null)
			{
				// GetLength(0) of this one-dimensional array is its length.
				for(Int32 i = 0; i < moGeneralCode.CodeLines.GetLength(0); i++)
				{
					if(moGeneralCode.CodeLines[i].Length > 1)
					{
						lstrBDR.Append(String.Format("{0}{1}{2}", '\t', moGeneralCode.CodeLines[i].Substring(2), "\n\r"));
					}
				}
			}

			lstrReturn = lstrBDR.ToString();
			return lstrReturn;
		}
		#endregion

		#region IFsmObject Members

		public Boolean Optimized
		{
			get 
			{
				return m_optimized;
			}
		}

		public IList<IFSMLink> Links
		{
			get { return moFSMLinks; }
		}

		/// <summary>
		/// FSMStates derives from List&lt;IFSMState&gt;, so callers get the list itself and can
		/// change it.
		/// </summary>
		public IList<IFSMState> States
		{
			get { return moFSMStates; }
		}

		public IFSMUserCode GeneralCode
		{
			get { return moGeneralCode; }
		}

		/// <summary>
		/// Emits a header comment, the START label with two NOPs, the idle user code, the block for
		/// the state reached from idle, the blocks of the other states, the general code and END
		/// START. A state block holds the output configuration labelled with the state name, and
		/// user code if placed During_Output_Update. It then has END name_TEST, the name_TEST
		/// label, and user code if Before_Test. Next comes one condition plus JMPT per link in
		/// priority order, then user code if After_Test, and END name_TEST again.
		/// </summary>
		public override String GetSourceFile()
		{
			StringBuilder lstrBDR = new StringBuilder();
			String lstrReturn;
			IFSMState loIdleState;
			IFSMState loStateOne = null;
			int index;

			Boolean lbExit;

			lstrBDR.Append(String.Format("{0}{1}", ";File automatically generated from the FSM Graph", "\n\r"));
			lstrBDR.Append("START");
			lstrBDR.Append(String.Format("{0}{1}{2}{3}", '\t', '\t', "NOP", "\n\r"));
			lstrBDR.Append(String.Format("{0}{1}{2}{3}", '\t', '\t', "NOP", "\n\r"));

			#region IDLE state

			// Found by a linear key search. Only its user code is emitted; it gets no output block
			// and no test block.
			loIdleState = moFSMStates[IDLE_STATE_KEY];
			
			// The cast requires the idle state to be an FSMState, because BuildStateUserCode
			// belongs to that class.
			lstrBDR.Append(((FSMState)loIdleState).BuildStateUserCode());

			// Only the last destination of a link leaving the idle state is kept as loStateOne
			// and gets the full block below. When no
			// link leaves idle, loStateOne stays null and the code below throws.
			foreach(IFSMLink loFSMLink in moFSMLinks)
			{
				// Origins are compared by reference, so a link must hold the very state object
				// stored in moFSMStates, not an equal copy.
				if(Object.ReferenceEquals(loFSMLink.OriginState, loIdleState))
				{
					loStateOne = loFSMLink.DestinationState;
				 
				}
			}

			// Profile.Outputs is the list in which the state looks up its first configured output
			// by key.
			lstrBDR.Append(((FSMState)loStateOne).BuildStateOutsConfigCode(Profile.Outputs));

			// The state's UserCodePosition picks one of three places for its user code. A state
			// matching none of the three gets no user code.
			if(loStateOne.UserCodePosition == eUserCodePosition.During_Output_Update)
			{
				lstrBDR.Append(((FSMState)loStateOne).BuildStateUserCode());
			}

			// Ends the output part; the name_TEST label written next marks where the state's link
			// tests begin.
			lstrBDR.Append(String.Format("{0}{1}{2}{3}{4}{5}", '\t', "END", '\t', loStateOne.Name, "_TEST", "\n\r"));
			lstrBDR.Append(String.Format("{0}{1}{2}{3}{4}", loStateOne.Name, "_TEST", '\t', "NOP", "\n\r"));
			
			if(loStateOne.UserCodePosition == eUserCodePosition.Before_Test)
			{
				lstrBDR.Append(((FSMState)loStateOne).BuildStateUserCode());
			}
	
			// Links are emitted by priority starting at 1. Each pass scans all links for this
			// origin and the current priority, emits the first match and then looks for the next
			// number. A pass without a match ends the loop, so priorities must run 1, 2, 3 without
			// gaps. With priorities 1, 2 and 4, only the first two are written; of two links
			// sharing a priority, only the earlier one in moFSMLinks is written.
			index = 1;
			lbExit = false;

			while(!lbExit)
			{
				lbExit = true;
				// The foreach casts each link it visits to FSMLink, so links must be FSMLink
				// instances.
				foreach(FSMLink loLink in moFSMLinks)
				{
					if(Object.ReferenceEquals(loLink.OriginState, loStateOne) && loLink.Priority == index)
					{
						lstrBDR.Append(loLink.BuildLinkCode());
						// The condition code is followed by JMPT naming the destination state.
						// That name is the label BuildStateOutsConfigCode writes on the
						// destination's output block.
						lstrBDR.Append(String.Format("{0}{1}{2}{3}{4}", '\t', "JMPT", '\t', loLink.DestinationState.Name, "\n\r"));
						index++;
						lbExit = false;
						// Restarts the scan from the first link for the next priority number.
						break;
					}
				}

			}

			if(loStateOne.UserCodePosition == eUserCodePosition.After_Test)
			{
				lstrBDR.Append(((FSMState)loStateOne).BuildStateUserCode());
			}
			
			// A second END name_TEST closes the test part of this state.
			lstrBDR.Append(String.Format("{0}{1}{2}{3}{4}{5}", '\t', "END", '\t', loStateOne.Name, "_TEST", "\n\r"));

			#endregion

			#region Other states
			// Every state is cast to FSMState. The idle state and the state reached from idle are
			// skipped by reference because their code was already written above.
			foreach(FSMState loState in moFSMStates)
			{
				if(!Object.ReferenceEquals(loState, loIdleState) && !Object.ReferenceEquals(loState, loStateOne))
				{
					lstrBDR.Append(loState.BuildStateOutsConfigCode(Profile.Outputs));
					
					if(loState.UserCodePosition == eUserCodePosition.During_Output_Update)
					{
						lstrBDR.Append(loState.BuildStateUserCode());
					}

					lstrBDR.Append(String.Format("{0}{1}{2}{3}{4}{5}", '\t', "END", '\t', loState.Name, "_TEST", "\n\r"));
					lstrBDR.Append(String.Format("{0}{1}{2}{3}{4}", loState.Name, "_TEST", '\t', "NOP", "\n\r"));

					if(loState.UserCodePosition == eUserCodePosition.Before_Test)
					{
						lstrBDR.Append(loState.BuildStateUserCode());
					}
					 
					// Same priority rule as for the state reached from idle: priorities 1, 2, 3 in
					// order, stopping at the first missing number.
					index = 1;
					lbExit = false;

					while(!lbExit)
					{
						lbExit = true;
						foreach(FSMLink loLink in moFSMLinks)
						{
							if(Object.ReferenceEquals(loLink.OriginState, loState) && loLink.Priority == index)
							{
								lstrBDR.Append(loLink.BuildLinkCode());
								lstrBDR.Append(String.Format("{0}{1}{2}{3}{4}", '\t', "JMPT", '\t', loLink.DestinationState.Name, "\n\r"));
								index++;
								lbExit = false;
								break;
							}
						}
					}

					if(loState.UserCodePosition == eUserCodePosition.After_Test)
					{
						lstrBDR.Append(loState.BuildStateUserCode());
					}

					lstrBDR.Append(String.Format("{0}{1}{2}{3}{4}{5}", '\t', "END", '\t', loState.Name, "_TEST", "\n\r"));
				}
			}
			#endregion
			
			// General code sits after every state block and just before the closing END START.
			lstrBDR.Append(pBuildGeneralCode());
			lstrBDR.Append(String.Format("{0}{1}{2}{3}", '\t', '\t', "END START", "\n\r"));

			lstrReturn = lstrBDR.ToString();

			return lstrReturn;
		}
		#endregion
	}
	#endregion

	#region FSM Link
	/// <summary>
	/// A directed transition with a priority, a condition token list and a drawn path;
	/// BuildLinkCode turns its condition into instruction lines.
	/// </summary>
	[Serializable]
	public class FSMLink : IFSMLink 
	{ 
		#region local variables
		
		private String msName;
		private String m_Description;
		private IFSMState moOriginState;
		private IFSMState moDestinationState;
		private Int32 miPriority;
		/// <summary>
		/// The condition as a flat list of variables, operators and parentheses whose keys give
		/// their positions. BuildLinkCode works on copies of it and does not change it.
		/// </summary>
		private FSMLinkElements moLinkElements;
		private IGraphicPath m_Extrapoints;
		
		#endregion

		#region constructors

		public FSMLink(string name, string sDescription, IFSMState originState, IGraphicPath oExtrapoints, IFSMState destinationState, int priority, FSMLinkElements linkElements)
		{
			msName = name;
			m_Description = sDescription;
			moOriginState = originState;
			moDestinationState = destinationState;
			miPriority = priority;
			moLinkElements = linkElements;
			m_Extrapoints = oExtrapoints;
		}
         
		#endregion

		#region IFSMLink

		public IGraphicPath ExtraPoints
		{
			get { return m_Extrapoints; }
			set { m_Extrapoints = value; }
		}
		
		/// <summary>
		/// Returns the FSMLinkElements object itself, keyed L0, L1 and so on.
		/// </summary>
		public IEnumerable<IFSMLinkCondition> Conditions
		{
			get
			{
				return moLinkElements;
			}
		}
		
		public String Description
		{
			get { return m_Description; }
		}
		
		public String Name
		{
			get
			{
				return msName;
			}
		}

		public Int32 Priority
		{
			get
			{
				return miPriority;
			}
		}
		
		public IFSMState OriginState
		{
			get 
			{
				return moOriginState;
			}
		}

		public IFSMState DestinationState
		{
			get 
			{
				return moDestinationState;
			}
		}
		#endregion
		
		#region methods

		/// <summary>
		/// Works in three stages on copies of moLinkElements. First it expands every "operator NOT
		/// (" by De Morgan until none is left, then it merges each operator followed by NOT into
		/// AND_NOT or OR_NOT, then it emits instructions with pCreateLinkCode. Example: A AND NOT
		/// (B OR C) becomes A AND ( NOT B AND NOT C ), then A AND ( NOT B AND_NOT C ), and is
		/// written as LOAD A, LOAD_NOT B, AND_NOT C, ANDB.
		/// </summary>
		internal String BuildLinkCode()
		{
			StringBuilder lstrBDR = new StringBuilder();
			String lstrReturn;
			FSMLinkElements loOneStepElements;
			FSMLinkElements loZeroStepElements;
			FSMLinkElements loTwoStepElements;
			IFSMLinkCondition loElement;
			IFSMLinkCondition loNextElement;
			IFSMLinkCondition loAuxElement;

			Int32 iStart = 0;
			Boolean lbExit; 
			Int32 iExit;

			loOneStepElements = new FSMLinkElements();//to save the list in the first step, with negations together with the names
			loZeroStepElements = new FSMLinkElements();//first with a copy of the original list
			loZeroStepElements.Clone(moLinkElements);

			// Each pass copies the current list into loOneStepElements, expanding where it can.
			// The copy becomes the next pass's input, and the loop repeats until a pass makes no
			// expansion.
			do
			{
				lbExit = true;
				foreach(IFSMLinkCondition element in loZeroStepElements)
				{
					// Only elements at or after iStart are copied. After an expansion, iStart is
					// the position just past the group's closing parenthesis, so the group's
					// original elements, already rewritten by pDeMorgan, are not copied again.
					if(Int32.Parse(element.Key.Substring(1)) >= iStart)
					{
						switch(element.Type)
						{
								#region secuential transition

							case eLinkElementType.Binary_Operator:

								iExit = Int32.Parse(element.Key.Substring(1));

								// The check reads the two elements after the operator, so it needs
								// both to exist; an operator close to the end is copied as it is.
								if(loZeroStepElements.Count > iExit + 2)
								{
									//a negated parenthesis after an operator is expanded with De Morgan's laws,
									//then the whole list is processed again
									loOneStepElements.Insert(element);


									loElement = loZeroStepElements[Int32.Parse(element.Key.Substring(1)) + 1];
									loNextElement = loZeroStepElements[Int32.Parse(element.Key.Substring(1)) + 2];

									if(loElement.Type == eLinkElementType.Unary_Operator && loNextElement.Type == eLinkElementType.Open_Parenthesis)
									{
										lbExit = false;

										iStart = pDeMorgan(loZeroStepElements, loOneStepElements, element);
									}
								}
								else
								{
									loOneStepElements.Insert(element);
								}

								break;
								#endregion

								#region all other elements

							default:
								loOneStepElements.Insert(element);
								break;
								#endregion
						}
					}
				}

				
				// Clear resets the key counter, so the clone is keyed from L0 again and keys keep
				// matching positions, which the Int32.Parse lookups depend on.
				loZeroStepElements.Clear();
				loZeroStepElements.Clone(loOneStepElements);
				loOneStepElements.Clear();
				iStart = 0;

			}while(!lbExit);

			// loOneStepElements was cleared at the end of the last pass, so this clone is also
			// keyed from L0.
			loOneStepElements.Clone(loZeroStepElements);
			loTwoStepElements = new FSMLinkElements();

			foreach(IFSMLinkCondition element in loOneStepElements)
			{
				// A binary operator followed by NOT becomes one AND_NOT, or OR_NOT for any
				// operator not named AND. A binary operator in the last position has nothing after
				// it and is left out.
				if(element.Type == eLinkElementType.Binary_Operator)
				{
					iExit = Int32.Parse(element.Key.Substring(1));
					
					if(loOneStepElements.Count > iExit + 1)
					{	
						loElement = loOneStepElements[Int32.Parse(element.Key.Substring(1)) + 1];

						if(loElement.Type == eLinkElementType.Unary_Operator)
						{
							if(element.Name == "AND")
							{
								loAuxElement = new FSMLinkElement("AND_NOT", eLinkElementType.Binary_Operator); 	

							}
							else
							{
								loAuxElement = new FSMLinkElement("OR_NOT", eLinkElementType.Binary_Operator); 									
							}

							loTwoStepElements.Insert(loAuxElement);
						}
						else
						{
							loTwoStepElements.Insert(element);
						}
					}

				}
				else if(element.Key != "L0")
				{
					//to ignore the negations, which were already procesed (in the previous FOR)
					if(!(element.Type == eLinkElementType.Unary_Operator) | !(loOneStepElements[Int32.Parse(element.Key.Substring(1)) - 1].Type == eLinkElementType.Binary_Operator))
					{
						// A NOT stays only when the element before it is not a binary operator,
						// for example after an opening parenthesis. The non-short-circuit | reads
						// the previous element for every element after L0.
						loTwoStepElements.Insert(element);
					}
				}
				else
				{
					//the first element has no previous element
					loTwoStepElements.Insert(element);
				}
				
			}

			// Starts at position 0 with bExit false, so a closing parenthesis at top level does
			// not end emission.
			pCreateLinkCode(lstrBDR, loTwoStepElements, 0, false);

			lstrReturn = lstrBDR.ToString();

			return lstrReturn;
		}

		#endregion

		#region private methods

		/// <summary>
		/// Walks the elements from iKey and writes one line per operand. A variable gets LOAD at
		/// the start or after anything but an operator, and LOAD_NOT after NOT. An operator
		/// followed by a variable writes "operator name", so that variable itself writes nothing.
		/// An operator followed by "(" recurses at the first element inside the group, then writes
		/// ANDB for AND or ORB for any other name. The recursive call returns the position of the
		/// ")" that stopped it, and the caller's increment steps past it.
		/// </summary>
		private Int32 pCreateLinkCode(StringBuilder oStrBuilder, FSMLinkElements twoStepElements, Int32 iKey, Boolean bExit)
		{
			IFSMLinkCondition loElement;
			IFSMLinkCondition loAuxElement = null;

			if(twoStepElements.Count != 0)
			{
				do
				{
					loElement = twoStepElements[iKey];

					// loAuxElement holds the next element; at the last element it keeps the value
					// from the previous step.
					if(iKey < twoStepElements.Count - 1)
					{
						loAuxElement = twoStepElements[iKey + 1];
					}
				
					if(loElement.Type == eLinkElementType.Variable)
					{
						if(iKey > 0)
						{
							loAuxElement = twoStepElements[iKey - 1];
					
							if(loAuxElement.Type == eLinkElementType.Unary_Operator)
							{
								oStrBuilder.Append(String.Format("{0}{1}{2}{3}{4}", '\t', "LOAD_NOT", '\t', loElement.Name, "\n\r"));
							}
							else if(loAuxElement.Type != eLinkElementType.Binary_Operator)//to ignore the operators "AND" and "Or"
							{
								oStrBuilder.Append(String.Format("{0}{1}{2}{3}{4}", '\t', "LOAD", '\t', loElement.Name, "\n\r"));
							}
						}
						else
						{
							oStrBuilder.Append(String.Format("{0}{1}{2}{3}{4}", '\t', "LOAD", '\t', loElement.Name, "\n\r"));
						}
				
					}
					else if(loElement.Type == eLinkElementType.Binary_Operator)
					{
						if(loAuxElement.Type == eLinkElementType.Open_Parenthesis)
						{ 
							iKey = pCreateLinkCode(oStrBuilder, twoStepElements, iKey + 2, true);

							if(loElement.Name == "AND") 
							{
								oStrBuilder.Append(String.Format("{0}{1}{2}{3}", '\t', "ANDB", '\t', "\n\r"));
							}
							else
							{
								oStrBuilder.Append(String.Format("{0}{1}{2}{3}", '\t', "ORB", '\t', "\n\r"));
							}

						
						}
						else
						{
							oStrBuilder.Append(String.Format("{0}{1}{2}{3}{4}", '\t', loElement.Name, '\t', loAuxElement.Name, "\n\r"));
						}
					}
					else if(loElement.Type == eLinkElementType.Close_Parenthesis)
					{
						// Inside a group (bExit true) the first ")" reached ends this call, and
						// the returned iKey points at it; at top level a ")" is passed over.
						if(bExit)
						{
							break;
						}
					}

					iKey++;

				}while(iKey != twoStepElements.Count );
			}
			bExit = false;

			return iKey;
		}

		/// <summary>
		/// el is the binary operator before "NOT (", which the caller has already written; this
		/// writes "(" and rewrites the group from three positions after el, past the NOT and the
		/// "(". A plain variable gets a NOT and a variable with NOT loses it. AND and OR swap. "NOT
		/// (...)" is copied without the NOT, and a plain "(...)" is copied with a NOT in front;
		/// nested groups are copied unchanged. Example: after OR, NOT (X AND NOT Y) becomes ( NOT X
		/// OR Y ).
		/// </summary>
		private Int32 pDeMorgan(FSMLinkElements zeroStepElements, FSMLinkElements oneStepElements, IFSMLinkCondition el)
		{
			IFSMLinkCondition loElement;
			IFSMLinkCondition loPreviousElement;
			IFSMLinkCondition loNewElement;
			IFSMLinkCondition loAuxElement = new FSMLinkElement("(", eLinkElementType.Open_Parenthesis);

			oneStepElements.Insert(loAuxElement);
		
			loNewElement = null;

			int i = 2;
			do
			{
				i++;
				// i is an offset from el's position; it is incremented before each read.
				loElement = zeroStepElements[Int32.Parse(el.Key.Substring(1)) + i];

				switch(loElement.Type)
				{
					case eLinkElementType.Variable: 
						// The previous element decides whether NOT is added; a NOT before the
						// variable was already dropped by the Unary_Operator case.
						loPreviousElement = zeroStepElements[Int32.Parse(loElement.Key.Substring(1)) - 1];

						if(loPreviousElement.Type != eLinkElementType.Unary_Operator)
						{
							loAuxElement = new FSMLinkElement("NOT", eLinkElementType.Unary_Operator);	
						
							oneStepElements.Insert(loAuxElement);
						}

						loAuxElement = new FSMLinkElement(loElement.Name, eLinkElementType.Variable);
						oneStepElements.Insert(loAuxElement);
						break;

					case eLinkElementType.Binary_Operator:
						if(loElement.Name == "AND")
						{
							loAuxElement = new FSMLinkElement("OR", eLinkElementType.Binary_Operator);
						}
						else
						{
							loAuxElement = new FSMLinkElement("AND", eLinkElementType.Binary_Operator);
						}

						oneStepElements.Insert(loAuxElement);
						break;
					
					// A NOT not followed by "(" writes nothing, which removes it from the
					// rewritten group.
					case eLinkElementType.Unary_Operator:
						int index = Int32.Parse(loElement.Key.Substring(1));
						
						if(zeroStepElements.Count > index + 1)
						{
							loNewElement = zeroStepElements[Int32.Parse(loElement.Key.Substring(1)) + 1];

							if(loNewElement.Type == eLinkElementType.Open_Parenthesis)
							{	
								loAuxElement = new FSMLinkElement(loNewElement.Name, eLinkElementType.Open_Parenthesis);
								oneStepElements.Insert(loAuxElement);

								// The returned index is absolute, while i here is an offset from
								// el, so it is converted; the next read is the element after the group.
								i = pCopyLinkElements(zeroStepElements, oneStepElements, loNewElement.Key) + 1 - Int32.Parse(el.Key.Substring(1));
							}
						}
				
						break;

					// A group without NOT becomes NOT followed by the group copied unchanged,
					// since negating the outer expression negates the group as a whole.
					case eLinkElementType.Open_Parenthesis:
						loAuxElement = new FSMLinkElement("NOT", eLinkElementType.Unary_Operator);
						oneStepElements.Insert(loAuxElement);
						
						loAuxElement = new FSMLinkElement(loElement.Name, eLinkElementType.Open_Parenthesis);
						oneStepElements.Insert(loAuxElement);

						i = pCopyLinkElements(zeroStepElements, oneStepElements, loElement.Key) + 1 - Int32.Parse(el.Key.Substring(1));
						break;

					case eLinkElementType.Close_Parenthesis:
					
						loAuxElement = new FSMLinkElement(loElement.Name, eLinkElementType.Close_Parenthesis);
						oneStepElements.Insert(loAuxElement);
						
						break;
				}
		
			}while(loElement.Type != eLinkElementType.Close_Parenthesis);
			
			// Absolute position just past the closing parenthesis; the caller stores it in iStart.
			return Int32.Parse(loElement.Key.Substring(1)) + 1;
		}
		
		/// <summary>
		/// to copy from the previous FSMLinkElements to a new one, until it finds the parenthesis closed of the initial opened parenthesis
		/// </summary>
		/// <param name="zeroStepElements"></param>
		/// <param name="oneStepElements"></param>
		/// <param name="skey"></param>
		/// <returns></returns>
		private Int32 pCopyLinkElements(FSMLinkElements zeroStepElements, FSMLinkElements oneStepElements, String skey)
		{
			// count starts at 1 for the parenthesis at skey. Example with skey L4: "(" at L5
			// raises count to 2, ")" at L7 lowers it to 1, and ")" at L9 lowers it to 0 and
			// returns 8. That is one less than the matching parenthesis, which has already been
			// copied.
			int count = 1;

			foreach(FSMLinkElement element in zeroStepElements)
			{
				// Elements at or before skey are skipped, so the copy begins right after the
				// opening parenthesis.
				if(Int32.Parse(element.Key.Substring(1)) > Int32.Parse(skey.Substring(1))) 
				{
				
					oneStepElements.Insert(element);
					
					if(element.Type == eLinkElementType.Open_Parenthesis) 
					{
						//count the number of parenthesis opened inside the parenthesis initial
						count = count + 1;
					}
					else if(element.Type == eLinkElementType.Close_Parenthesis)
					{
						if(count > 0)
						{
							//decrease the count with each parenthesis closed find
							count = count - 1;
						}

						// Only the matching parenthesis brings the count to 0 and ends the copy.
						if(count == 0)
						{
							//when the count is at 0 means the parenthesis found right now is the one which closes 
							//the parenthesis which is opened in the position 'skey'
							return Int32.Parse(element.Key.Substring(1)) - 1;
						}
					}
				}
			}

			// Reached only when no matching closing parenthesis is found.
			return 0;
		}
		#endregion
	}
	#endregion

	#region FSM Link Elements
	/// <summary>
	/// Keys each inserted element "L" plus the number of elements added since the last Clear. After
	/// a Clear, keys equal positions (L0, L1, ...), and code turns a key back into an index with
	/// Int32.Parse(Key.Substring(1)).
	/// </summary>
	[Serializable]
	public class FSMLinkElements : ReadOnlyList<IFSMLinkCondition> 
	{
		#region local variables

		const String KEY_PREFIX = "L";
		
		/// <summary>
		/// Number of Add calls since the last Clear; it becomes the number in the next key.
		/// </summary>
		private Int32 miKey;

		#endregion

		#region methods

		/// <summary>
		/// Stores the element as given without setting its key, but still advances miKey.
		/// </summary>
		public void Add(IFSMLinkCondition FSMLinkEl) 
		{
			m_innerList.Add(FSMLinkEl);
			miKey++;
		}

		public void Clear() 
		{
			m_innerList.Clear();
			miKey = 0;
		}

		/// <summary>
		/// Stores a new element with the same name and type, never the caller's object, and gives
		/// it the next key; the source element's key is ignored.
		/// </summary>
		public void Insert(IFSMLinkCondition FSMLinkEl)
		{
			FSMLinkElement loFSMLinkEl = new FSMLinkElement(FSMLinkEl.Name, FSMLinkEl.Type);
			loFSMLinkEl.Key = String.Format("{0}{1}", KEY_PREFIX, miKey.ToString());

			this.Add(loFSMLinkEl);
		}

		/// <summary>
		/// Appends re-keyed copies after any existing elements and continues the numbering; callers
		/// Clear first to get keys from L0.
		/// </summary>
		public void Clone(FSMLinkElements elements)
		{
            FSMLinkElement element;
       
				foreach(IFSMLinkCondition link in elements)
				{
					element = new FSMLinkElement(link.Name, link.Type);
					element.Key = String.Format("{0}{1}", KEY_PREFIX, miKey.ToString());
			
					this.Add(element);
				}
        
		}

		#endregion
		
	}
	#endregion

	#region FSM Link Element
	[Serializable]
	public class FSMLinkElement : IFSMLinkCondition 
	{
		#region local variables

		private String msName;
		private String msKey;
		private eLinkElementType meType;

		#endregion

		#region contructors

		/// <summary>
		/// Key stays null until FSMLinkElements assigns one.
		/// </summary>
		public FSMLinkElement(String name, eLinkElementType type)
		{
			msName = name;
			meType = type;
		}
		#endregion

		#region IFSMLinkCondition

		public String Key
		{
			get
			{ 
				return msKey; 
			}
			set
			{ 
				msKey = value; 
			}
		}

		public String Name
		{
			get { return msName; }
		}

		public eLinkElementType Type
		{
			get { return meType; }
		}
		#endregion
	}
	#endregion

	#region FSM States
	[Serializable]
	public class FSMStates : List<IFSMState>
	{
		#region public properties

		/// <summary>
		/// Linear scan returning the first state whose Key equals the argument, or null when none
		/// does; the inner this[i] is the int indexer of List.
		/// </summary>
		public IFSMState this[String key]
		{
			get
			{
				for(Int32 i= 0; i <= Count-1; i++)
				{
					if(this[i].Key == key)
					{
						return this[i];
					}
				}

				return null;
			}
		}
		#endregion
	}
	#endregion

	#region FSM State
	/// <summary>
	/// A state with its output configuration, user code and code placement, plus a drawing
	/// rectangle. BuildStateOutsConfigCode and BuildStateUserCode produce its two pieces of the
	/// listing.
	/// </summary>
	[Serializable]
	public class FSMState : IFSMState 
	{
		#region local variables
		
		private String msName;
		private String msDescription;
		private String msKey;

		private eUserCodePosition meUserCodePos;

		private List<IFSMStateOutConfig> moOutsConfig;
		private FSMUserCode moUserCode;
		private Rectangle m_Position;
		
		#endregion

		#region contructors

		public FSMState(String name, String description, String key,
							eUserCodePosition userCodePos, List<IFSMStateOutConfig> OutsConfig,
							FSMUserCode userCode, Rectangle oPosition)
		{
			msName = name;
			msDescription = description;
			msKey = key;
			meUserCodePos = userCodePos;
			moOutsConfig = OutsConfig;
			moUserCode = userCode;
			m_Position = oPosition;
		}
		
		#endregion

		#region IFSMState Members

		public String Description
		{
			get { return msDescription; }
		}

		public IFSMUserCode UserCode
		{
			get { return moUserCode; }
		}

		public String Name
		{
			get
			{
				return msName;
			}
		}

		public String Key
		{
			get
			{
				return msKey;
			}
		}

		public eUserCodePosition UserCodePosition
		{
			get
			{
				return meUserCodePos;
			}
		}

		public IList<IFSMStateOutConfig> Outputs
		{
			get
			{
				return moOutsConfig;
			}
		}

		public Rectangle Position
		{
			get { return m_Position; }
		}
		#endregion
		#region private methods

		/// <summary>
		/// With a null configuration nothing is written, including the state-name label that JMPT
		/// lines target. Otherwise the list needs at least one entry, and outs must hold a
		/// PLCOutput named by the first entry's Key that has at least one bit.
		/// </summary>
		internal String BuildStateOutsConfigCode(ObjectItemList<IOutput> outs)
		{
			String lstrTest;
			StringBuilder lstrBDR = new StringBuilder();
			String lstrReturn;

			if(moOutsConfig != null)
			{
				// Name of bit 0 of the output named by the first configured entry.
				lstrTest = ((PLCOutput)outs.GetItemByName(moOutsConfig[0].Key)).Bits[0].Name;

				// The state name goes in the label column, so jumps to this state land on this
				// line.
				lstrBDR.Append(String.Format("{0}{1}{2}{3}{4}{5}", this.Name, '\t', "LOAD", '\t', lstrTest, "\n\r"));
				lstrBDR.Append(String.Format("{0}{1}{2}{3}{4}", '\t', "OR_NOT", '\t', lstrTest, "\n\r"));

				// Each entry is cast to FSMStateOutConfig and writes its own value-to-output
				// lines.
				foreach(FSMStateOutConfig soOutConfig in moOutsConfig)
				{
					lstrBDR.Append(soOutConfig.BuildOutConfigCode());
				}
			}

			lstrReturn = lstrBDR.ToString();

			return lstrReturn;
		}

		/// <summary>
		/// Writes a label line with a comment naming the state, each code line tab-indented with
		/// its first two characters removed, and an end comment. A null Label is formatted as empty
		/// text. Unlike pBuildGeneralCode, no line is skipped here, so every line needs at least
		/// two characters.
		/// </summary>
		internal String BuildStateUserCode()
		{
			StringBuilder lstrBDR = new StringBuilder();
			String lstrReturn;

			if(moUserCode != null)
			{
				lstrBDR.Append(String.Format("{0}{1}{2}{3}{4}{5}", moUserCode.Label, '\t', ";add here the code for state", " ", this.Name, "\n\r"));

				for(Int32 i = 0; i < moUserCode.CodeLines.GetLength(0); i++)
				{
					lstrBDR.Append(String.Format("{0}{1}{2}", '\t', moUserCode.CodeLines[i].Substring(2), "\n\r"));
				}

				lstrBDR.Append(String.Format("{0}{1}{2}", '\t', ";end of User Code", "\n\r"));
			}

			lstrReturn = lstrBDR.ToString();

			return lstrReturn;
		}
		#endregion
    }
	#endregion

	#region FSM State Out Config
	[Serializable]
	public class FSMStateOutConfig : IFSMStateOutConfig 
	{
		#region local variables

		private String msName;
		private String msKey;
		private eOutputValueType meType;
		private String msValue;

		#endregion

		#region constructors

		public FSMStateOutConfig(String name, String key, eOutputValueType type, String value)
		{
			msName = name;
			msKey = key;
			meType = type;
			msValue = value;
		}
		
		#endregion

		#region  IFSMStateOutConfig Members

		public String Name
		{
			get { return msName; }
		}

		public eOutputValueType Type
		{
			get { return meType; }
		}

		public String Key
		{
			get { return msKey; }
		}

		public String Value
		{
			get { return msValue; }
		}
		#endregion

		#region private methods
		/// <summary>
		/// A Numeric_Value becomes a hex constant through pGetHexValue and is written after GETC;
		/// any other type writes Value as it is after GETD. Both end with PUTD to the output named
		/// msName.
		/// </summary>
		internal String BuildOutConfigCode()
		{
			StringBuilder lstrBDR = new StringBuilder();
			String lstrReturn;
			String lstrValue;

			if(meType == eOutputValueType.Numeric_Value)
			{
				lstrValue = pGetHexValue(msValue);
				lstrBDR.Append(String.Format("{0}{1}{2}{3}{4}", '\t', "GETC", '\t', lstrValue, "\n\r"));
			}
			else
			{
				lstrBDR.Append(String.Format("{0}{1}{2}{3}{4}", '\t', "GETD", '\t', msValue, "\n\r")); 
			}
			lstrBDR.Append(String.Format("{0}{1}{2}{3}{4}", '\t', "PUTD", '\t', msName, "\n\r")); 

			lstrReturn = lstrBDR.ToString();

			return lstrReturn;
		}

		/// <summary>
		/// Maps each character to one bit, the first character to index 7 down to index 0.
		/// Characters past the eighth are ignored, and missing ones leave their bits false.
		/// Example: "1010" sets indices 7 and 5 and clears the rest. The converted byte is returned
		/// with "00" in front.
		/// </summary>
		private String pGetHexValue(String value)
		{
			BitArray loBitsAr = new BitArray(8);
			Byte[] lbytes = new byte[1];
			Int32 i = 7;
			

			foreach(Char lchar in value)
			{
				// Each character is parsed as one hex digit; zero gives false and any other digit
				// gives true, while a non-hex character makes Int32.Parse throw FormatException.
				loBitsAr[i] = (Int32.Parse(String.Concat("", lchar), System.Globalization.NumberStyles.HexNumber) == 0 ? 0 : 1) != 0;
				i--;

				if(i == -1) 
				{
					break;
				}
			}
			lbytes[0] = BaseConverter.BitsToByte(loBitsAr);

			return "00" + BaseConverter.ByteToHex(lbytes);

		}
		#endregion
	}
	#endregion

	#region FSM User Code
	[Serializable]
	public class FSMUserCode : IFSMUserCode
	{
		#region local variables

		private String msLabel;
		private String[] maLines;
		
		#endregion

		#region contructors

		public FSMUserCode(String label, String [] lines)
		{
			msLabel = label;
			maLines = lines;
		}

		/// <summary>
		/// Leaves Label null; BuildStateUserCode then writes an empty label.
		/// </summary>
		public FSMUserCode(String [] lines)
		{
			maLines = lines;
		}
		
		#endregion

		#region IFSMUserCode Members

		public String Label
		{
			get { return msLabel; }
		}

		public String[] CodeLines
		{
			get { return maLines; }
		}
		#endregion

	}
	#endregion
}
