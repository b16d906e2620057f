/*
 * Turns lists of points into worker requests and queues them on a shared Worker, one request per
 * point, choosing the request builder by the point's runtime type. Read, template read, write,
 * override and release all follow the same loop: build a request, enqueue it, and on the first
 * enqueue result of -1 call ClearQueue, stop and return false. An empty list returns true.
 * ReadPoint4SkinPolling differs: it returns nothing and does not look at enqueue results.
 */
using System.Collections.Generic;
using JALBERIO.Common.Types;
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.FXCommProN2.Client.Procedures;

namespace JALBERIO.FXCommProN2.Client
{
    class N2PointManager
    {
        private IN2NetworkServer _server;
        /// <summary>
        /// Every command shares this queue and the requests run later, so a true result means only
        /// that every request was queued, not that the device answered.
        /// </summary>
        private Worker _worker;
    
        /// <summary>
        /// Constructeur N2PointManager
        /// </summary>
        /// <param name="server"></param>
        /// <param name="worker"></param>
        public N2PointManager(IN2NetworkServer server, Worker worker)
        {
            _server = server;
            _worker = worker;
        }

        #region Manager Commands
        /// <summary>
        /// Méthode pour lire les points
        /// </summary>
        /// <param name="points"></param>
        /// <param name="Priority"></param>
        /// <returns></returns>
        public bool ReadPoint(List<ICommProN2Point> points, int Priority)
        {
            bool status = true;

            foreach (ICommProN2Point p in points)
            {
                WorkerRequest request;

                // CommProCustomPoint derives from CommProN2Point, so it must be tested first;
                // swapping the two tests would send custom points down the N2 branch.
                if (p is CommProCustomPoint)
                {
                    request = (p as CommProCustomPoint).CreateReadPointRequest(Priority);
                }
                else if (p is CommProN2Point)
                {
                    request = (p as CommProN2Point).CreateReadPointRequest(Priority);
                }
                else
                {
                    // Any point that is neither a custom point nor an N2 point is taken as a
                    // PRNPoint.
                    request = (p as PRNPoint).CreateReadPointRequest(Priority);
                }

                // On a -1 from Enqueue, ClearQueue is called on the worker, the rest of the list
                // is skipped and false is returned. Example: with three points and the second
                // enqueue returning -1, the third request is never built.
                if (_worker.Enqueue(request) == -1)
                {
                    status = false;
                    _worker.ClearQueue();
                    break;
                }
            }

            return status;
        }

        /// <summary>
        /// Méthode pour template de lecture des points
        /// </summary>
        /// <param name="points"></param>
        /// <param name="Priority"></param>
        /// <returns></returns>
        public bool ReadTemplatePoint(List<ICommProN2Point> points, int Priority)
        {
            bool status = true;

            foreach (ICommProN2Point p in points)
            {
                WorkerRequest request;

                // There is no custom-point test here: custom points are CommProN2Point instances,
                // so they get a polling request through this branch.
                if (p is CommProN2Point)
                {
                    request = (p as CommProN2Point).CreatePointPollingRequest(Priority);
                }
                else
                {
                    request = (p as PRNPoint).CreatePointPollingRequest(Priority);
                }

                if (_worker.Enqueue(request) == -1)
                {
                    status = false;
                    _worker.ClearQueue();
                    break;
                }
            }

            return status;
        }

        /// <summary>
        /// Read points in order to determine their proper type
        /// </summary>
        /// <param name="points"></param>
        /// <param name="Priority"></param>
        public void ReadPoint4SkinPolling(List<ICommProN2Point> points, int Priority)
        {
            // Unlike the other commands, nothing is returned and the Enqueue result is not
            // checked, so every point is queued whatever the worker answers.
            WorkerRequest request = null;

            if (points.Count > 0)
            {
                foreach (ICommProN2Point p in points)
                {
                    // Custom points get a plain read request, while N2 and other points get a
                    // polling request.
                    if(p is CommProCustomPoint)
                    {
                        request = (p as CommProCustomPoint).CreateReadPointRequest(Priority);
                    }
                    else if (p is CommProN2Point)
                    {
                        request = (p as CommProN2Point).CreatePointPollingRequest(Priority);
                    }
                    else
                    {
                        request = (p as PRNPoint).CreatePointPollingRequest(Priority);
                    }

                    _worker.Enqueue(request);
                }
            }
        }

        /// <summary>
        /// Méthode pour écrire sur les points
        /// </summary>
        /// <param name="points"></param>
        /// <param name="NewValue"></param>
        /// <param name="Priority"></param>
        /// <returns></returns>
        public bool WritePoint(List<ICommProN2Point> points, IValue NewValue, int Priority)
        {
            bool status = true;

            foreach (ICommProN2Point p in points)
            {
                // Every point is cast to GenericN2Point whatever its subtype; CommProN2Point and
                // CommProCustomPoint both derive from it. The same NewValue is sent to every point
                // in the list.
                WorkerRequest request = (p as GenericN2Point).CreateWritePointRequest(Priority, NewValue);

                if (_worker.Enqueue(request) == -1)
                {
                    status = false;
                    _worker.ClearQueue();
                    break;
                }
            }

            return status;
        }

        /// <summary>
        /// Méthode pour overrider les points
        /// </summary>
        /// <param name="points"></param>
        /// <param name="NewValue"></param>
        /// <param name="Priority"></param>
        /// <returns></returns>
        public bool OverridePoint(List<ICommProN2Point> points, IValue NewValue, int Priority)
        {
            bool status = true;

            foreach (ICommProN2Point p in points)
            {
                // This is the same loop as WritePoint, but it builds override requests that carry
                // NewValue.
                WorkerRequest request = (p as GenericN2Point).CreateOverridePointRequest(Priority, NewValue);

                if (_worker.Enqueue(request) == -1)
                {
                    status = false;
                    _worker.ClearQueue();
                    break;
                }
            }

            return status;
        }

        /// <summary>
        /// Méthode pour release les points
        /// </summary>
        /// <param name="points"></param>
        /// <param name="Priority"></param>
        /// <returns></returns>
        public bool ReleasePoint(List<ICommProN2Point> points, int Priority)
        {
            bool status = true;

            foreach (ICommProN2Point p in points)
            {
                WorkerRequest request;

                // Custom points match this test too, since they are CommProN2Point instances, so
                // they get a release request like N2 points.
                if (p is CommProN2Point)
                {
                    request = (p as CommProN2Point).CreateReleasePointRequest(Priority);
                }
                else
                {
                    request = (p as PRNPoint).CreateReleasePointRequest(Priority);
                }
                
                if (_worker.Enqueue(request) == -1)
                {
                    status = false;
                    _worker.ClearQueue();
                    break;
                }
            }

            return status;
        }

        #endregion
    }
}
